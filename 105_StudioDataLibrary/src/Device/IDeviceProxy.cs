using A = Studio.Data.Library.Device.Connection;
using B = Studio.Data.Model.Configuration;

namespace Studio.Data.Library.Device
{
	/// <summary>
	/// Device proxy carrying association, validation and logon state for an online device.
	/// </summary>
	public interface IDeviceProxy : IElementProxy<B.DataDevice>, IElementProxy
	{
        /// <summary>
        /// Check if established connection supports only a specific set of a powermeter models
        /// </summary>
        bool IsTypeSupported { get; set; }

        /// <summary>
        /// Check if powerMeter model is possible to change
        /// </summary>
        bool IsModelSupported { get; set; }

        /// <summary>
        /// Check if the cell bridge was initialized
        /// </summary>
        bool IsBridgeInitialized { get; set; }

        /// <summary>
        /// Gets whether this device instance is properly validated for an active connection
        /// </summary>
        bool IsValidated { get; set; }

        /// <summary>
        /// Gets whether this device has an asociation. Opening a connection to a device,
        /// which has an association always return no response.
        /// </summary>
        bool IsAssociated { get; }

        /// <summary>
        /// Disassociates the device.
        /// </summary>
        void Disassociate();
        
        /// <summary>
        /// Gets whether this device contains the association information. Opening a connection to a device is
        /// not a requirement in this case.
        /// </summary>
        bool ContainsAssociationInformation { get; }

        /// <summary>
        /// Gets the presented device model
        /// </summary>
        string PresentedDeviceModel { get; }

        /// <summary>
        /// Get the logon status 
        /// </summary>
        bool IsLogOn { get; set; }

        /// <summary>
        /// Removes stored association data from the device; the result tells whether anything was
        /// cleared.
        /// </summary>
        bool ClearAssociationData();

        /// <summary>
        /// Tells whether the device is a template rather than a concrete device instance.
        /// </summary>
        bool IsTemplate { get; }
    }
}
