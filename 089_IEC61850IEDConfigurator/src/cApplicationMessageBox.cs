/*
 * Routes the application's message boxes through the gMsgBox dialog while callers keep the
 * standard Windows Forms enums. Each Show converts the button set and icon to their gMsgBox
 * counterparts, shows the prompt with Application.ProductName as caption and a horizontal button
 * layout, and maps the returned value back to a DialogResult.
 */
using System.Drawing;
using System.Windows.Forms;
// Define static conversion functions specific for the application. These provide a wrapper around the
// MessageBox function so that the approach and look-and-feel given to the users is not affected by it

namespace IEC61850_IED_Configurator
{
	public class cApplicationMessageBox
	{

		public static DialogResult Show(string MsgBoxPrompt, MessageBoxButtons Buttons, MessageBoxIcon Icon)
		{
			gMsgBox.Buttons Buttons1 = ConvertButtons(Buttons);
			gMsgBox.InfoIcon InfoIcon = ConvertIcon(Icon);

            return ConvertResult(gMsgBox.MessageBox.Show(MsgBoxPrompt, Application.ProductName, Buttons1, InfoIcon, gMsgBox.ButtonsLayout.Horizontal));
		}

		/// <summary>
		/// The check box starts ticked only when OpenCheckBoxState is Checked, so Indeterminate
		/// starts unticked; its state when the dialog closes comes back through ClosedCheckBoxState
		/// as Checked or Unchecked.
		/// </summary>
		public static DialogResult Show(string MsgBoxPrompt, MessageBoxButtons Buttons, MessageBoxIcon Icon, string CheckBoxPrompt, CheckState OpenCheckBoxState, ref CheckState ClosedCheckBoxState)
		{
			gMsgBox.Buttons Buttons1 = ConvertButtons(Buttons);
			gMsgBox.InfoIcon InfoIcon = ConvertIcon(Icon);

			bool cbOpenState = (OpenCheckBoxState == CheckState.Checked ? true: false);
			bool cbClosedState = false;

			gMsgBox.MessageBoxResult mbrValue = gMsgBox.MessageBox.Show(MsgBoxPrompt, Application.ProductName,
			Buttons1, InfoIcon, gMsgBox.ButtonsLayout.Horizontal, gMsgBox.UserCheckBox.Show,
			CheckBoxPrompt, cbOpenState, ref cbClosedState);

			ClosedCheckBoxState = (!cbClosedState ? CheckState.Unchecked : CheckState.Checked);

			return ConvertResult(mbrValue);
		}

		/// <summary>
		/// Any button set not listed here falls back to a single OK button.
		/// </summary>
		private static gMsgBox.Buttons ConvertButtons(MessageBoxButtons Buttons)
		{
			switch (Buttons) 
			{
                case MessageBoxButtons.AbortRetryIgnore:
                    return gMsgBox.Buttons.AbortRetryIgnore;
                case MessageBoxButtons.OK:
                    return gMsgBox.Buttons.OK;
                case MessageBoxButtons.OKCancel:
                    return gMsgBox.Buttons.OKCancel;
                case MessageBoxButtons.RetryCancel:
                    return gMsgBox.Buttons.RetryCancel;
                case MessageBoxButtons.YesNo:
                    return gMsgBox.Buttons.YesNo;
                case MessageBoxButtons.YesNoCancel:
                    return gMsgBox.Buttons.YesNoCancel;
                default:
                    return gMsgBox.Buttons.OK;
			}
		}
		
		/// <summary>
		/// Because enum members share values, each case also covers its aliases: Hand and Stop show
		/// the error icon, Warning the warning icon, and Asterisk, used by the limit warnings of
		/// the numeric controls, the information icon; any other value shows no icon.
		/// </summary>
		private static gMsgBox.InfoIcon ConvertIcon(MessageBoxIcon Icon)
		{
			switch (Icon)
			{
				// Error shares its value with Hand and Stop
				case MessageBoxIcon.Error:
					return gMsgBox.InfoIcon.Error;

				// Exclamation shares its value with Warning
				case MessageBoxIcon.Exclamation:
					return gMsgBox.InfoIcon.Warning;

				// Information shares its value with Asterisk
				case MessageBoxIcon.Information:
					return gMsgBox.InfoIcon.Information;

				case MessageBoxIcon.None:
					return gMsgBox.InfoIcon.None;

				case MessageBoxIcon.Question:
					return gMsgBox.InfoIcon.Question;

                default:
                    return gMsgBox.InfoIcon.None;
            }
		}
		
		/// <summary>
		/// Reads the dialog's answer as a DialogResult and passes the listed values through
		/// unchanged; any other value is reported as OK.
		/// </summary>
		private static DialogResult ConvertResult(gMsgBox.MessageBoxResult Result)
		{
			switch (Result.ValueAsDialogResult) 
			{
				case DialogResult.Abort:
					return DialogResult.Abort;

				case DialogResult.Cancel:
					return DialogResult.Cancel;

				case DialogResult.Ignore:
					return DialogResult.Ignore;

				case DialogResult.No:
					return DialogResult.No;

				case DialogResult.None:
					return DialogResult.None;

				case DialogResult.OK:
					return DialogResult.OK;

				case DialogResult.Retry:
					return DialogResult.Retry;

				case DialogResult.Yes:
					return DialogResult.Yes;

				default:
					return DialogResult.OK;
			}
		}
	}
}
