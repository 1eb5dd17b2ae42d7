namespace Studio.View.Module.Device.OpenDefaultSettingsWizard
{
	/// <summary>
	/// Hands the models a caller supports to the wizard's model list.
	/// </summary>
	public class OpenDefaultSettingsWizardPresenter
	{
		private readonly OpenDefaultSettingsWizard mView;

		public OpenDefaultSettingsWizardPresenter(OpenDefaultSettingsWizard view)
		{
			mView = view;
		}

		public string[] Models
		{
			set { mView.Models = value; }
		}
	}
}
