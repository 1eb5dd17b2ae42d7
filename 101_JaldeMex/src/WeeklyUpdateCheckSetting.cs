/*
 * Defines a timed setting named WeeklyUpdateCheck with a seven-day TimeSpan.
 */
using System;

public sealed class WeeklyUpdateCheckSetting : TimedSetting
{
	public WeeklyUpdateCheckSetting() : base(SettingNames.WeeklyUpdateCheck, new TimeSpan(7, 0, 0, 0))
	{
	}
}
