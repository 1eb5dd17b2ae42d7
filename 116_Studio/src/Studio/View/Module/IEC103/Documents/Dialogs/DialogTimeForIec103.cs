using System;
using Studio.Data.Driver.Iec103;
using Studio.View.Module.Document.Dialogs;

namespace Studio.View.Module.IEC103.Documents.Dialogs
{
	/// <summary>
	/// Edits an IEC 103 time setting: the text is the time as HH.mm.ss followed by the time format
	/// postfix of the driver, when it has one.
	/// </summary>
	public class DialogTimeForIec103 : DialogTime
	{
		public DialogTimeForIec103(String header, String currentText)
			: base(header, ToTimeText(currentText))
		{
			this.Text = header;
		}

		/// <summary>
		/// Gets the time as string followed by the time format postfix.
		/// </summary>
		public new String StringTime
		{
			get
			{
				string time = base.StringTime.Replace(':', '.');
				string postfix = Iec103Utilities.TimeFormatPostfix;
				return string.IsNullOrEmpty(postfix) ? time : time + ' ' + postfix.Trim();
			}
		}

		/// <summary>
		/// The setting's text without its postfix, in the base dialog's HH:mm:ss form.
		/// </summary>
		private static string ToTimeText(string currentText)
		{
			if (string.IsNullOrEmpty(currentText))
			{
				return string.Empty;
			}
			string time = currentText.Trim();
			int space = time.IndexOf(' ');
			if (space > 0)
			{
				time = time.Substring(0, space);
			}
			return time.Replace('.', ':');
		}
	}
}
