/*
 * Decides whether a setting element passes the editable filter. Any non-null element passes unless
 * it is an ISetting whose Enabled flag is false. The filter's initial on/off state comes from the
 * stored SettingsFilterOnlyEditable user setting.
 */
using Melrovex.Common;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Settings.Properties;

namespace Studio.View.Module.Document
{
	internal class OnlyEditableSettingsFilter : ConfigurableFilter<ISettingElement>
	{
		#region Properties

		public override bool IsExclusive
		{
			get { return true; }
		}

		#endregion //Properties

		#region Constructors

		public OnlyEditableSettingsFilter(string name)
		{
			Name = name;
			Enabled = Studio.Settings.Properties.Settings.Default.SettingsFilterOnlyEditable;
		}

		#endregion Constructors

		#region Methods

		public override bool IsApplicable(ISettingElement element)
		{
			if (element != null)
			{
				var setting = element as ISetting;
				// Elements that are not ISetting always pass, so only ISetting instances are
				// judged by Enabled; a null element falls through and is rejected.
				return setting == null || setting.Enabled;
			}
			return false;
		}

		#endregion //Methods
	}
}
