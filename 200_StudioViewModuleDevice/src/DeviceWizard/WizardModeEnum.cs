namespace Studio.View.Module.Device.DeviceWizard
{
	/// <summary>
	/// What the device wizard asks for: a whole new device, or only the relay type and model a
	/// settings or DNP3 file is converted to, or the model of an imported device's settings.
	/// </summary>
	public enum WizardModeEnum
	{
		AddDevice,
		CONVERT_SETTING,
		CONVERT_PASCAL_DNP,
		ConfigureSettingsOnly
	}
}
