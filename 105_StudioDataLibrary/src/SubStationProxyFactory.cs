/*
 * Creates a SubStationProxy when the element is a DataSubStation and returns null otherwise,
 * including for null input.
 */
using Melrovex.Globalization;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Library
{
    public class SubStationProxyFactory : IElementProxyFactory
    {
        #region Methods

        public IElementProxy Create(IElement element)
        {
            var substation = element as DataSubStation;
            if (substation == null)
            {
                return null;
            }
            else
            {
                return new SubStationProxy(substation);
            }
        }

        #endregion

        #region Properties

        public string SupportedType
        {
            get
            {
                // The key is the full type name of DataSubStation, the type the returned proxy
                // wraps.
                return typeof(DataSubStation).ToString();
            }
        }

        #endregion
    }
}
