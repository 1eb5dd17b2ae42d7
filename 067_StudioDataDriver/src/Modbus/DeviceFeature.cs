using Studio.Data.Model.Configuration;

namespace Studio.Data.Driver.Modbus
{
	/// <summary>
	/// Features of the Modbus driver. A feature is the folder type whose files it serves, as the
	/// relay type collection's FeatureId tells.
	/// </summary>
	public enum DeviceFeature
	{
		MeasurementSetting = FileFolderEnum.Settings,
		EventLogs = FileFolderEnum.EventLogs,
		DisturbanceRecords = FileFolderEnum.DR,
		Readout = FileFolderEnum.Readout
	}
}
