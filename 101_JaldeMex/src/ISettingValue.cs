/// <summary>
/// One setting shown in a settings panel: its name, its value, the value kept in the encrypted
/// settings file, and its default.
/// </summary>
public interface ISettingValue
{
	string SettingsName { get; set; }

	dynamic Value { get; set; }

	dynamic ValueInFile { get; set; }

	dynamic StoredDefault { get; set; }
}
