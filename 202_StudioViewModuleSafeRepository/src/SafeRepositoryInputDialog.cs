using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace Studio.View.Module.SafeRepository
{
	/// <summary>
	/// Asks for the two values a repository call needs: the login and password of the user (the
	/// password hidden), or the reference and serial number under which the repository keeps a
	/// device's files. OK needs both values.
	/// </summary>
	public class SafeRepositoryInputDialog : Form
	{
		private TextBox mFirstBox;

		private TextBox mSecondBox;

		private Button mButtonOK;

		public SafeRepositoryInputDialog(string title, string firstLabel, string first, string secondLabel, string second, bool hideSecond)
		{
			TableLayoutPanel layout = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, RowCount = 3, Padding = new Padding(8) };
			layout.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
			layout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
			mFirstBox = new TextBox { Name = "mFirstBox", Dock = DockStyle.Fill, Text = first };
			mSecondBox = new TextBox { Name = "mSecondBox", Dock = DockStyle.Fill, Text = second, UseSystemPasswordChar = hideSecond };
			layout.Controls.Add(new Label { Text = firstLabel, AutoSize = true, Anchor = AnchorStyles.Left }, 0, 0);
			layout.Controls.Add(mFirstBox, 1, 0);
			layout.Controls.Add(new Label { Text = secondLabel, AutoSize = true, Anchor = AnchorStyles.Left }, 0, 1);
			layout.Controls.Add(mSecondBox, 1, 1);

			mButtonOK = new Button { Name = "mButtonOK", Text = LanguageResources.GetString("OK"), DialogResult = DialogResult.OK, Size = new Size(75, 25) };
			Button cancel = new Button { Text = LanguageResources.GetString("Cancel"), DialogResult = DialogResult.Cancel, Size = new Size(75, 25) };
			FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 36 };
			buttons.Controls.Add(cancel);
			buttons.Controls.Add(mButtonOK);
			Controls.Add(layout);
			Controls.Add(buttons);
			mFirstBox.TextChanged += (s, e) => UpdateOK();
			mSecondBox.TextChanged += (s, e) => UpdateOK();
			UpdateOK();

			Text = title;
			AcceptButton = mButtonOK;
			CancelButton = cancel;
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MinimizeBox = false;
			MaximizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new Size(380, 150);
		}

		public string First
		{
			get { return mFirstBox.Text.Trim(); }
		}

		public string Second
		{
			get { return mSecondBox.UseSystemPasswordChar ? mSecondBox.Text : mSecondBox.Text.Trim(); }
		}

		private void UpdateOK()
		{
			mButtonOK.Enabled = First.Length > 0 && Second.Length > 0;
		}
	}
}
