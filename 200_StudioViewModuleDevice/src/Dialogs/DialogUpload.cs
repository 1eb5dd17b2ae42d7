using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Model.Configuration;
using Studio.View.Library;

namespace Studio.View.Module.Device
{
	/// <summary>
	/// Reads a value of the view on the UI thread (a dialog marshals its getters with Invoke).
	/// </summary>
	public delegate int DelegatePvoidRint();

	/// <summary>
	/// What a send presenter tells its dialog when the work has ended.
	/// </summary>
	public interface IDialogUploadView : IView
	{
		void EndUploadWork(bool succeeded, string message);
	}

	/// <summary>
	/// Base of the dialogs that send a file to a device: a hint and a table that the derived dialog
	/// fills with its choices, a Send and a Cancel button. Send starts the derived dialog's work;
	/// Cancel asks it to stop first and closes the dialog when it may.
	/// </summary>
	public class DialogUpload : Form, IDialogUploadView
	{
		protected SplitContainer mSplit;
		protected TableLayoutPanel mTableLayoutPanelFiles;
		protected Label mLabelHint;
		protected Button mSendButton;
		protected Button mCancelButton;
		private FlowLayoutPanel mButtonsPanel;

		public DialogUpload(DataDevice device, DataDevicePort devicePort)
		{
			InitializeComponent();
		}

		public void ChangeLanguage(IResourceManager rm)
		{
			OnChangeLanguage(rm);
		}

		protected virtual void OnChangeLanguage(IResourceManager rm)
		{
			Text = LanguageResources.GetString("Send");
			mSendButton.Text = LanguageResources.GetString("Send");
			mCancelButton.Text = LanguageResources.GetString("Cancel");
		}

		/// <summary>
		/// Starts the send; the derived dialog hands it to its presenter.
		/// </summary>
		public virtual void StartUploadWork()
		{
		}

		/// <summary>
		/// Asks the running send to stop; false keeps the dialog open.
		/// </summary>
		public virtual bool CancelWork()
		{
			return true;
		}

		/// <summary>
		/// Called by the presenter (from any thread) when the send has ended: the result is shown
		/// and a successful send closes the dialog.
		/// </summary>
		public void EndUploadWork(bool succeeded, string message)
		{
			if (InvokeRequired)
			{
				Invoke(new Action<bool, string>(EndUploadWork), succeeded, message);
				return;
			}
			mSendButton.Enabled = true;
			mLabelHint.Text = message;
			if (succeeded)
			{
				DialogResult = DialogResult.OK;
			}
		}

		private void OnSendClick(object sender, EventArgs e)
		{
			mSendButton.Enabled = false;
			StartUploadWork();
		}

		private void OnCancelClick(object sender, EventArgs e)
		{
			Close();
		}

		protected override void OnFormClosing(FormClosingEventArgs e)
		{
			if (DialogResult != DialogResult.OK && !CancelWork())
			{
				e.Cancel = true;
			}
			base.OnFormClosing(e);
		}

		private void InitializeComponent()
		{
			mSplit = new SplitContainer();
			mTableLayoutPanelFiles = new TableLayoutPanel();
			mLabelHint = new Label();
			mButtonsPanel = new FlowLayoutPanel();
			mSendButton = new Button();
			mCancelButton = new Button();
			mSplit.Panel2.SuspendLayout();
			mSplit.SuspendLayout();
			SuspendLayout();

			mSplit.Dock = DockStyle.Fill;
			mSplit.Panel2.Controls.Add(mTableLayoutPanelFiles);
			mSplit.Panel2.Controls.Add(mLabelHint);

			mLabelHint.Dock = DockStyle.Top;
			mLabelHint.Height = 40;
			mLabelHint.Padding = new Padding(20, 10, 0, 0);

			mTableLayoutPanelFiles.Dock = DockStyle.Fill;
			mTableLayoutPanelFiles.ColumnCount = 4;
			mTableLayoutPanelFiles.RowCount = 9;
			for (int i = 0; i < mTableLayoutPanelFiles.ColumnCount; i++)
			{
				mTableLayoutPanelFiles.ColumnStyles.Add(new ColumnStyle(i == 0 ? SizeType.Absolute : SizeType.AutoSize, 20F));
			}
			for (int i = 0; i < mTableLayoutPanelFiles.RowCount; i++)
			{
				mTableLayoutPanelFiles.RowStyles.Add(new RowStyle(SizeType.AutoSize));
			}

			mButtonsPanel.Dock = DockStyle.Bottom;
			mButtonsPanel.FlowDirection = FlowDirection.RightToLeft;
			mButtonsPanel.Height = 36;
			mButtonsPanel.Controls.Add(mCancelButton);
			mButtonsPanel.Controls.Add(mSendButton);

			mSendButton.Name = "mSendButton";
			mSendButton.Size = new Size(80, 25);
			mSendButton.Text = "Send";
			mSendButton.Enabled = false;
			mSendButton.Click += OnSendClick;

			mCancelButton.Name = "mCancelButton";
			mCancelButton.Size = new Size(80, 25);
			mCancelButton.Text = "Cancel";
			mCancelButton.Click += OnCancelClick;

			Controls.Add(mSplit);
			Controls.Add(mButtonsPanel);
			AcceptButton = mSendButton;
			CancelButton = mCancelButton;
			FormBorderStyle = FormBorderStyle.Sizable;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			mSplit.Panel2.ResumeLayout(false);
			mSplit.ResumeLayout(false);
			ResumeLayout(false);
		}
	}
}
