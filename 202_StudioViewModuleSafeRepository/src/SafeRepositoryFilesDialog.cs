using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace Studio.View.Module.SafeRepository
{
	/// <summary>
	/// A list of files with check boxes, one column per given heading; OK hands back the items of the
	/// checked rows.
	/// </summary>
	public class SafeRepositoryFilesDialog : Form
	{
		private ListView mFilesList;

		public SafeRepositoryFilesDialog(string title, params string[] columns)
		{
			mFilesList = new ListView { Name = "mFilesList", Dock = DockStyle.Fill, View = System.Windows.Forms.View.Details, CheckBoxes = true, FullRowSelect = true };
			foreach (string column in columns)
			{
				mFilesList.Columns.Add(column, 120);
			}

			Button ok = new Button { Name = "mButtonOK", Text = LanguageResources.GetString("OK"), DialogResult = DialogResult.OK, Size = new Size(75, 25) };
			Button cancel = new Button { Text = LanguageResources.GetString("Cancel"), DialogResult = DialogResult.Cancel, Size = new Size(75, 25) };
			FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 36 };
			buttons.Controls.Add(cancel);
			buttons.Controls.Add(ok);
			Controls.Add(mFilesList);
			Controls.Add(buttons);

			Text = title;
			AcceptButton = ok;
			CancelButton = cancel;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new Size(620, 300);
		}

		public void AddRow(object item, params string[] cells)
		{
			mFilesList.Items.Add(new ListViewItem(cells) { Tag = item });
		}

		public List<object> CheckedItems
		{
			get
			{
				List<object> items = new List<object>();
				foreach (ListViewItem row in mFilesList.CheckedItems)
				{
					items.Add(row.Tag);
				}
				return items;
			}
		}
	}
}
