/*
 * Declares a wizard host: a settable title, a panel for page content, and page navigation.
 */
using System.Windows.Forms;

namespace Studio.View.Controls.Wizard
{
	public interface IWizardForm
	{
		#region Properties
		string Text
		{
			get;
			set;
		}

		Panel ContentPanel
		{
			get;
		}
		#endregion

		#region Interfaces
		void NextPage();
		void PreviousPage();
		#endregion
	}
}
