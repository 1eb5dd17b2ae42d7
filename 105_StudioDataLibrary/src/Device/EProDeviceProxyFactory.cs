using Studio.Data.Model;
using Studio.Settings;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Library.Device
{
	/// <summary>
	/// Factory of device proxy for EPRO device type.
	/// </summary>
	public class EProDeviceProxyFactory: IElementProxyFactory
	{
       	#region Methods
        /// <summary>
        /// Create an instance of Device proxy for EPRO device type.
        /// </summary>
        /// <param name="element"></param>
        /// <returns></returns>
        public IElementProxy Create(IElement element)
        {
            // On vérifie que l'élément est du bon type.
            DataDevice configuration = element as DataDevice;
            // Returns null for any element that is not a DataDevice.
            return (configuration != null) ? new EProDeviceProxy(configuration) : null;
        }
		#endregion

		#region Properties
		public string SupportedType 	
		{
            // Key is the DataDevice type name plus the VelraBex protocol value. Unlike the
            // folder factories, it is formatted with the current culture.
            get { return string.Format("{0},{1}", typeof(Studio.Data.Model.Configuration.DataDevice).ToString(), (int)Model.ProtocolTypeEnum.VelraBex); } 
		}
		#endregion
	}
}
