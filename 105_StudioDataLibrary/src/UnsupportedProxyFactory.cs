/*
 * Wraps any element in an UnsupportedProxy without checks, null included. Its key is the IElement
 * type name.
 */
using Studio.Data.Model;

namespace Studio.Data.Library
{
    public class UnsupportedProxyFactory : IElementProxyFactory
    {
        #region Members

        #endregion

        #region Methods

        public IElementProxy Create(IElement element)
        {
            return new UnsupportedProxy(element);
        }

        #endregion

        #region Properties

        public string SupportedType
        {
            get
            {
                return typeof(IElement).ToString();
            }
        }
        #endregion
    }
}
