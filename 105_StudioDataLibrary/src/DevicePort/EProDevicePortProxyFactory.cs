using Studio.Data.Model.Configuration;
using Studio.Settings;
using Studio.Data.Model;

namespace Studio.Data.Library.DevicePort
{
    /// <summary>
    /// Factory of device port proxy for EPro device.
    /// </summary>
    public class EProDevicePortProxyFactory : IElementProxyFactory
    {
        #region Methods
        /// <summary>
        /// Create an instance of EPro device port proxy.
        /// </summary>
        /// <param name="element"></param>
        /// <returns></returns>
        public IElementProxy Create(IElement element)
        {
            // On vérifie que l'élément est du bon type.
            DataDevicePort configuration = element as DataDevicePort;
            // Returns null for any element that is not a DataDevicePort.
            return (configuration != null) ? new EProDevicePortProxy(configuration) : null;
        }
        #endregion

        #region Properties
        public string SupportedType
        {
            get 
            { 
                // Key pairs the DataDevicePort type name with the VelraBex protocol value and is
                // formatted with the current culture.
                return string.Format("{0},{1}", typeof(Studio.Data.Model.Configuration.DataDevicePort).ToString(), (int)ProtocolTypeEnum.VelraBex); 
            }
        }
        #endregion
    }
}
