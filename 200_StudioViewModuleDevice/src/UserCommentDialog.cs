using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace Studio.View.Module.Device
{
	/// <summary>
	/// Asks for the user comment stored with an extracted file (a COMTRADE record, a record without
	/// oscillography or a user file). With a predefined comment the box starts with the given
	/// device information.
	/// </summary>
	public class UserCommentDialog : Form
	{
		public enum FileType
		{
			Comtrade,
			DrWithoutOscilloFunction,
			UserFile
		}

		private TextBox mCommentBox;

		private Button mButtonOK;

		private Button mButtonCancel;

		public UserCommentDialog(bool askForPredefinedComment, FileType fileType, string deviceInfo)
		{
			InitializeComponent();
			Text = LanguageResources.GetString(fileType == FileType.UserFile ? "UserComment" : "DisturbanceRecords");
			if (askForPredefinedComment && !string.IsNullOrEmpty(deviceInfo))
			{
				mCommentBox.Text = deviceInfo;
			}
			mButtonOK.Text = LanguageResources.GetString("OK");
			mButtonCancel.Text = LanguageResources.GetString("Cancel");
		}

		/// <summary>
		/// True centres the dialog on its owner, false on the screen.
		/// </summary>
		public bool CenterParent
		{
			get { return StartPosition == FormStartPosition.CenterParent; }
			set { StartPosition = value ? FormStartPosition.CenterParent : FormStartPosition.CenterScreen; }
		}

		public string UserComment
		{
			get { return mCommentBox.Text.Trim(); }
		}

		private void InitializeComponent()
		{
			mCommentBox = new TextBox { Multiline = true, Dock = DockStyle.Fill, ScrollBars = ScrollBars.Vertical };
			mButtonOK = new Button { DialogResult = DialogResult.OK, Size = new Size(75, 25) };
			mButtonCancel = new Button { DialogResult = DialogResult.Cancel, Size = new Size(75, 25) };
			FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 36 };
			buttons.Controls.Add(mButtonCancel);
			buttons.Controls.Add(mButtonOK);
			Controls.Add(mCommentBox);
			Controls.Add(buttons);
			AcceptButton = mButtonOK;
			CancelButton = mButtonCancel;
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MinimizeBox = false;
			MaximizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterScreen;
			ClientSize = new Size(400, 180);
		}
	}
}
