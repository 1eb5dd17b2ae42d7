/*
 * Declares the view a progress presenter drives: the bar's bounds and position, a label, a busy
 * flag, and prompts for a user choice.
 */
using System.Windows.Forms;
using Studio.View.Library;
using Studio.Data.Facade;

namespace Studio.View.Controls.Dialog
{
	public interface IProgessDialogView : IView
	{
		bool Start(Form parent);

		int Value
		{
			get;
			set;
		}
		int Maximum
		{
			get;
			set;
		}
		int Minimum
		{
			get;
			set;
		}
		string Label
		{
			get;
			set;
		}
		bool Works
		{
			get;
			set;
		}
		void AllowChoice(BackgroundChoiceButtons buttons);
		void SetLabelWithoutLog(string message);
	}
}
