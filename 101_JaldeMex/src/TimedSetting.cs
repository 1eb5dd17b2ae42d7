using System;
using System.Globalization;

using JaldeMex.SoftwareUpdate.ViewModels.TabSettings;

/// <summary>
/// A setting that holds a period.
/// </summary>
public class TimedSetting : RegistrySetting
{
	public TimedSetting(string registryName, TimeSpan defaultPeriod)
		: base(registryName, defaultPeriod.ToString("c", CultureInfo.InvariantCulture))
	{
	}

	public TimeSpan Period
	{
		get
		{
			TimeSpan period;
			if (TimeSpan.TryParseExact(SettingsValue, "c", CultureInfo.InvariantCulture, out period))
			{
				return period;
			}
			// An unreadable stored value is replaced by the default.
			ResetSetting();
			return TimeSpan.ParseExact(DefaultValue, "c", CultureInfo.InvariantCulture);
		}
		set
		{
			SettingsValue = value.ToString("c", CultureInfo.InvariantCulture);
		}
	}
}
