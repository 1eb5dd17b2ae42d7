/*
 * Decides whether a setting element passes the modified filter. Non-null elements pass unless they
 * are ISetting and not modified. The filter's initial on/off state comes from the stored
 * SettingsFilterOnlyModified user setting.
 */
using Melrovex.Common;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Settings.Properties;

namespace Studio.View.Module.Document
{
	internal class OnlyModifiedSettingsFilter : ConfigurableFilter<ISettingElement>
	{
		#region Properties

		public override bool IsExclusive
		{
			get { return true; }
		}

		#endregion //Properties

		#region Constructors

		public OnlyModifiedSettingsFilter(string name)
		{
			Name = name;
			Enabled = Studio.Settings.Properties.Settings.Default.SettingsFilterOnlyModified;
		}

		#endregion Constructors

		#region Methods

		public override bool IsApplicable(ISettingElement element)
		{
			// IsModified is read only for ISetting elements; any other non-null element passes
			// unchecked, and null never passes.
			return element != null && (!(element is ISetting) || element.IsModified);
		}

		#endregion //Methods
	}
}
