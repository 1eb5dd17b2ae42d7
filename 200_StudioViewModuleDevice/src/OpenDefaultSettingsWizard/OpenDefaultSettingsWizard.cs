using Studio.Data.Facade;
using Studio.View.Module.Device.DeviceWizard;

namespace Studio.View.Module.Device.OpenDefaultSettingsWizard
{
	/// <summary>
	/// The device wizard asking only for the relay type and model of default settings (a file
	/// conversion's destination, or an imported device's settings).
	/// </summary>
	public class OpenDefaultSettingsWizard : DeviceWizard.DeviceWizard
	{
		private readonly OpenDefaultSettingsWizardPresenter mPresenter;

		public OpenDefaultSettingsWizard(IDataFacade dataFacade, WizardModeEnum mode)
			: this(dataFacade, mode, string.Empty, string.Empty)
		{
		}

		public OpenDefaultSettingsWizard(IDataFacade dataFacade, WizardModeEnum mode, string deviceType, string deviceModel)
			: base(dataFacade, mode, deviceType, deviceModel)
		{
			mPresenter = new OpenDefaultSettingsWizardPresenter(this);
		}

		public OpenDefaultSettingsWizardPresenter Presenter
		{
			get { return mPresenter; }
		}
	}
}
