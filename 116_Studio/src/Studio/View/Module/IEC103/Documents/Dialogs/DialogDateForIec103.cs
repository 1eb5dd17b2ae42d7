using System;
using System.Windows.Forms;
using Studio.Data.Driver.Iec103;
using Studio.View.Module.Document.Dialogs;

namespace Studio.View.Module.IEC103.Documents.Dialogs
{
	/// <summary>
    /// A dialog to select a date and assign it to an edit field.
    /// The dialog indicates the possibility of manual change with a suffix.
	/// </summary>
	public class DialogDateForIec103 : DialogDate 
	{
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// A dialog to select a date and assign it to an edit field.
		/// The dialog indicates the possibility of manual change with a suffix (dd.MM.yy).
		/// </summary>
		/// <param name="header">The header text.</param>
		/// <param name="currentText">The current text (default text if there is no valid one).</param>
		public DialogDateForIec103(String header, String currentText)
			: base(header, currentText)
		{
			InitializeComponent();
			this.Text = header;
			// The picker is limited to 1 Jan 1997 through 31 Oct 2096, so values outside this
			// range cannot be chosen.
			dateTimePicker.MinDate = new DateTime(1997,1,1);
			dateTimePicker.MaxDate = new DateTime(2096,10,31);
			// The current text is in the device's own date format, which the base dialog does not
			// read, so the picker and the format postfix are set from it here.
			StringDate = currentText;
		}
        
		/// <summary>
		/// Gets or sets the date as string followed by the date format postfix.
		/// </summary>
		/// <value>The date as string.</value>
		public override String StringDate
		{
			get
			{
				// The display format comes from the postfix with month tokens swapped for the
				// .NET-compatible form before formatting.
				String format_postfix = Iec103Utilities.Iec103GetDateFormat(Iec103Utilities.DateFormatPostfix.Trim());
				format_postfix = format_postfix.Replace(Iec103Utilities.formatMonth, Iec103Utilities.formatMonthCompatible);
				try
				{
				return dateTimePicker.Value.ToString(format_postfix) + ' ' + Iec103Utilities.DateFormatPostfix;

				}
				catch
				{}
				// If formatting with the configured postfix throws, the same format is retried
				// with the literal "dd.MM.yy" postfix; an exception here propagates.
				return dateTimePicker.Value.ToString(format_postfix) + ' ' + "dd.MM.yy";

			}
			set
			{
				// MinDateTime is set before parsing so the conversion uses the picker's lower
				// bound.
				Iec103Utilities.MinDateTime = dateTimePicker.MinDate;
				dateTimePicker.Value = Iec103Utilities.Iec103StringDateToDotNETDataTime(value);
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.mPanelMain.SuspendLayout();
			this.SuspendLayout();
			// 
			// mPanelMain
			// 
			this.mPanelMain.Size = new System.Drawing.Size(394, 128);
			// 
			// DialogDateForIec103
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(394, 208);
			this.Name = "DialogDateForIec103";
			this.Text = "DialogDateForIec103";
			this.mPanelMain.ResumeLayout(false);
			this.ResumeLayout(false);
		}
	}
}
