/*
 * Turns a DataDevice element into a CourierDeviceProxy, and SupportedType names the element type
 * it answers for. Both members are virtual, so a subclass can replace the proxy type or the key
 * string.
 */
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Driver.Courier
{
    public class CourierDeviceProxyFactory : IElementProxyFactory
    {
        /////////////////////////////////////////////////////////////////
        #region PUBLIC CONSTRUCTOR(s)
        /////////////////////////////////////////////////////////////////

        public CourierDeviceProxyFactory()
        {
        }

        /////////////////////////////////////////////////////////////////
        #endregion
        #region PUBLIC MEMBER FUNCTION(s)
        /////////////////////////////////////////////////////////////////

        #region Methods

        /// <summary>
        /// Create the element proxy for the given element
        /// </summary>
        /// <param name="element">the element from which we want to get the proxy</param>
        /// <returns>the resulting proxy</returns>
        public virtual IElementProxy Create(IElement element)
        {
            // With as, an element of another type, or a null element, reaches the null return
            // rather than throwing.
            DataDevice deviceFolder = element as DataDevice;
            if (deviceFolder != null)
            {
                return new CourierDeviceProxy(deviceFolder);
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
            // The key is the full name of DataDevice followed by ",1". For example, N.DataDevice
            // gives "N.DataDevice,1".
            get { return string.Format("{0},1", typeof(DataDevice).ToString()); }
        }
        #endregion

        /////////////////////////////////////////////////////////////////
        #endregion
        #region PRIVATE MEMBER FUNCTION(s)
        /////////////////////////////////////////////////////////////////
        #endregion
    }
}
