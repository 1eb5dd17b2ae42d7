using System;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.View.Module.Document.Dialogs;

namespace Studio.View.Module.IEC103.Documents.Dialogs
{
	/// <summary>
	/// Edits an IEC 103 numeric setting. A setting that can be blocked gets a Blocked check box; a
	/// blocked value is accepted as it is, without the range check.
	/// </summary>
	public class DialogNumericForIec103 : DialogNumeric
	{
		private readonly CheckBox mCheckBoxBlocked = new CheckBox { AutoSize = true, Dock = DockStyle.Bottom };

		public DialogNumericForIec103(String header, String currentValue, String minValue, String maxValue, String stepSize, String unit, bool isBlockedChangeable, bool isUnitSymbol)
			: base(header, currentValue, minValue, maxValue, stepSize, unit, isUnitSymbol)
		{
			mCheckBoxBlocked.Text = LanguageResources.GetString("Blocked");
			mCheckBoxBlocked.Visible = isBlockedChangeable;
			mPanelMain.Controls.Add(mCheckBoxBlocked);
		}

		public bool ValueBlocked
		{
			get { return mCheckBoxBlocked.Checked; }
			set { mCheckBoxBlocked.Checked = value; }
		}

		protected override void OnOk()
		{
			if (ValueBlocked)
			{
				DialogResult = DialogResult.OK;
				Close();
				return;
			}
			base.OnOk();
		}
	}
}
