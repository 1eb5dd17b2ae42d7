/*
 * Turns a DataDevicePort element into a CourierDevicePortProxy, and SupportedType names the
 * element type it answers for. Both members are virtual, so a subclass can swap in a different
 * proxy or key.
 */
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Driver.Courier
{
	public class CourierDevicePortProxyFactory : IElementProxyFactory
    {
        /////////////////////////////////////////////////////////////////
        #region PUBLIC CONSTRUCTOR(s)
        /////////////////////////////////////////////////////////////////
        public CourierDevicePortProxyFactory()
        {
        }

        /////////////////////////////////////////////////////////////////
        #endregion
        #region PUBLIC IElementProxyFactory MEMBER FUNCTION(s)
        /////////////////////////////////////////////////////////////////

        #region Methods

        /// <summary>
        /// Create the element proxy for the given element
        /// </summary>
        /// <param name="element">the element from which we want to get the proxy</param>
        /// <returns>the resulting proxy</returns>
        public virtual IElementProxy Create(IElement element)
        {
            // The as test makes any other element type, and a null element, fall through to the
            // null return instead of throwing.
            DataDevicePort proxy = element as DataDevicePort;
            if (proxy != null)
            {
                return new CourierDevicePortProxy(proxy);
            }

            return null;
        }

        #endregion
        #region Properties

        /// <summary>
        /// Gets the supported element type
        /// </summary>
        public virtual string SupportedType
        {
            // The key is the full name of DataDevicePort with ",1" appended. For example, a type
            // named N.DataDevicePort gives "N.DataDevicePort,1".
            get { return string.Format("{0},1", typeof(DataDevicePort).ToString()); }
        }
        #endregion

        /////////////////////////////////////////////////////////////////
        #endregion
        #region PRIVATE MEMBER FUNCTION(s)
        /////////////////////////////////////////////////////////////////
        #endregion
    }
}
