/*
 * Builds Iec103DeviceProxy objects for DataDevice elements and reports the type key they are
 * registered under.
 */
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Driver.Iec103
{
    /// <summary>
    /// Device proxy Factory class for Iec103Device devices
    /// </summary>
    public class Iec103DeviceProxyFactory : IElementProxyFactory
    {
        #region Public methods

        virtual public IElementProxy Create(IElement element)
        {
            DataDevice device = element as DataDevice;

            // Any element that is not a DataDevice gives null.
            return device != null ? new Iec103DeviceProxy(device) : null;
        }

        #endregion

        #region Public properties

        virtual public string SupportedType
        {
            get
            {
                // The key is the full DataDevice type name followed by ",3", the same suffix the
                // port proxy factory adds to its own type.
                return string.Format("{0},3", typeof(DataDevice).ToString());
            }
        }

        #endregion
    }
}
