/*
 * A dialog that shows a disclaimer in the current language and lets the user continue only after
 * accepting it. The OK button starts disabled and is enabled only while the accept box is ticked.
 * OK sets Result to Accepted and closes the form. Cancel ends the application, and so does closing
 * the form in any other way while Result is still None. Callers read the public Result field once
 * the form has closed.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using Melrovex.Common;
using Melrovex.Globalization;

namespace Studio.View.Module.Security.Dialogs
{
	public class DisclaimerDialog : Form
	{
		private IContainer components;

		private Button mOkButton;

		private Button mCancelButton;

		private CheckBox mAcceptCheckBox;

		private RichTextBox mDisclaimerRichTextBox;

		private TableLayoutPanel mContentTableLayoutPanel;

		private TableLayoutPanel mBottomTableLayoutPanel;

		private Panel mBottomSeparatorPanel;

		private ToolStrip mToolStrip;

		private ToolStripLabel mDisclaimerTitleLabel;

		private ToolStripLabel mImageContainer;

		/// <summary>
		/// Stays None unless OK is clicked, and FormClosed treats None as a refusal.
		/// </summary>
		public DisclaimerDialogResult Result = DisclaimerDialogResult.None;

		public DisclaimerDialog()
		{
			InitializeComponent();
			mToolStrip.Renderer = new Studio.View.Library.BlackToolStripRenderer(0, 0);
			ChangeLanguage();
		}

		private void ChangeLanguage()
		{
			string language = LanguageResources.Language;
			try
			{
				// For language "de" this gives <exe
				// folder>\Globalization\Security\de\disclaimer.rtf.
				string text = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "Globalization\\Security\\" + language + "\\disclaimer.rtf");
				if (!File.Exists(text))
				{
					// Missing and empty files are thrown into the catch below, so they get the
					// same fallback as a failed load.
					throw new Exception("File " + text + " is missing");
				}
				using (Stream stream = File.OpenRead(text))
				{
					if (stream.Length == 0L)
					{
						throw new Exception("File " + text + " is empty");
					}
					mDisclaimerRichTextBox.LoadFile(stream, RichTextBoxStreamType.RichText);
				}
			}
			catch
			{
				// Any exception in the block, including one from LoadFile on unreadable RTF, shows
				// this plain-text resource instead.
				mDisclaimerRichTextBox.Text = LanguageResources.GetString("DisclaimerPlainText");
			}
			mOkButton.Text = LanguageResources.GetString("OK");
			mCancelButton.Text = LanguageResources.GetString("Cancel");
			mAcceptCheckBox.Text = LanguageResources.GetString("IHaveReadUnderstood");
			mDisclaimerTitleLabel.Text = LanguageResources.GetString("DisclaimerNotice");
			// The title is the product name plus the short version with its stage, formatted with
			// the invariant culture.
			base.Text = LanguageResources.GetString("ProductName") + " " + string.Format(CultureInfo.InvariantCulture, "{0}", VersionInfo.AssemblyVersionShortWithStage);
		}

		private void OK_Click(object sender, EventArgs e)
		{
			Result = DisclaimerDialogResult.Accepted;
			Close();
		}

		private void mAcceptCheckBox_CheckedChanged(object sender, EventArgs e)
		{
			if (mAcceptCheckBox.Checked)
			{
				mOkButton.Enabled = true;
			}
			else
			{
				mOkButton.Enabled = false;
			}
		}

		private void DisclaimerDialog_FormClosed(object sender, FormClosedEventArgs e)
		{
			// Closing by the title bar or system menu without accepting ends the application.
			if (Result == DisclaimerDialogResult.None)
			{
				Application.Exit();
			}
		}

		private void mCancelButton_Click(object sender, EventArgs e)
		{
			// Cancel, which is also the form's CancelButton and so fires on Escape, exits the
			// application rather than only closing the dialog.
			Application.Exit();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			mOkButton = new System.Windows.Forms.Button();
			mDisclaimerRichTextBox = new System.Windows.Forms.RichTextBox();
			mAcceptCheckBox = new System.Windows.Forms.CheckBox();
			mCancelButton = new System.Windows.Forms.Button();
			mContentTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
			mBottomTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
			mBottomSeparatorPanel = new System.Windows.Forms.Panel();
			mToolStrip = new System.Windows.Forms.ToolStrip();
			mDisclaimerTitleLabel = new System.Windows.Forms.ToolStripLabel();
			mImageContainer = new System.Windows.Forms.ToolStripLabel();
			mContentTableLayoutPanel.SuspendLayout();
			mBottomTableLayoutPanel.SuspendLayout();
			mToolStrip.SuspendLayout();
			SuspendLayout();
			mOkButton.Anchor = System.Windows.Forms.AnchorStyles.Left;
			mOkButton.Enabled = false;
			mOkButton.Location = new System.Drawing.Point(428, 4);
			mOkButton.MinimumSize = new System.Drawing.Size(0, 25);
			mOkButton.Name = "mOkButton";
			mOkButton.Size = new System.Drawing.Size(75, 25);
			mOkButton.TabIndex = 1;
			mOkButton.Text = "OK";
			mOkButton.UseVisualStyleBackColor = true;
			mOkButton.Click += new System.EventHandler(OK_Click);
			mDisclaimerRichTextBox.BackColor = System.Drawing.Color.White;
			mDisclaimerRichTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
			mDisclaimerRichTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
			mDisclaimerRichTextBox.Location = new System.Drawing.Point(42, 17);
			mDisclaimerRichTextBox.Name = "mDisclaimerRichTextBox";
			mDisclaimerRichTextBox.ReadOnly = true;
			mDisclaimerRichTextBox.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical;
			mDisclaimerRichTextBox.Size = new System.Drawing.Size(528, 218);
			mDisclaimerRichTextBox.TabIndex = 0;
			mDisclaimerRichTextBox.TabStop = false;
			mDisclaimerRichTextBox.Text = "";
			mAcceptCheckBox.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			mAcceptCheckBox.BackColor = System.Drawing.Color.Transparent;
			mAcceptCheckBox.Font = new System.Drawing.Font("Tahoma", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 238);
			mAcceptCheckBox.Location = new System.Drawing.Point(42, 241);
			mAcceptCheckBox.Name = "mAcceptCheckBox";
			mAcceptCheckBox.Size = new System.Drawing.Size(528, 34);
			mAcceptCheckBox.TabIndex = 1;
			mAcceptCheckBox.Text = "I have read, understood and agree to the disclaimer notice.";
			mAcceptCheckBox.UseVisualStyleBackColor = false;
			mAcceptCheckBox.CheckedChanged += new System.EventHandler(mAcceptCheckBox_CheckedChanged);
			mCancelButton.Anchor = System.Windows.Forms.AnchorStyles.Left;
			mCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			mCancelButton.Location = new System.Drawing.Point(509, 4);
			mCancelButton.MinimumSize = new System.Drawing.Size(0, 25);
			mCancelButton.Name = "mCancelButton";
			mCancelButton.Size = new System.Drawing.Size(75, 25);
			mCancelButton.TabIndex = 2;
			mCancelButton.Text = "&Cancel";
			mCancelButton.UseVisualStyleBackColor = true;
			mCancelButton.Click += new System.EventHandler(mCancelButton_Click);
			mContentTableLayoutPanel.ColumnCount = 3;
			mContentTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 39f));
			mContentTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100f));
			mContentTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 21f));
			mContentTableLayoutPanel.Controls.Add(mDisclaimerRichTextBox, 1, 1);
			mContentTableLayoutPanel.Controls.Add(mAcceptCheckBox, 1, 2);
			mContentTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
			mContentTableLayoutPanel.Location = new System.Drawing.Point(0, 48);
			mContentTableLayoutPanel.Name = "mContentTableLayoutPanel";
			mContentTableLayoutPanel.RowCount = 4;
			mContentTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 14f));
			mContentTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100f));
			mContentTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			mContentTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 14f));
			mContentTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20f));
			mContentTableLayoutPanel.Size = new System.Drawing.Size(594, 292);
			mContentTableLayoutPanel.TabIndex = 1;
			mBottomTableLayoutPanel.AutoSize = true;
			mBottomTableLayoutPanel.BackColor = System.Drawing.SystemColors.Control;
			mBottomTableLayoutPanel.ColumnCount = 4;
			mBottomTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100f));
			mBottomTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			mBottomTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			mBottomTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7f));
			mBottomTableLayoutPanel.Controls.Add(mBottomSeparatorPanel, 0, 0);
			mBottomTableLayoutPanel.Controls.Add(mOkButton, 1, 1);
			mBottomTableLayoutPanel.Controls.Add(mCancelButton, 2, 1);
			mBottomTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
			mBottomTableLayoutPanel.Location = new System.Drawing.Point(0, 340);
			mBottomTableLayoutPanel.MinimumSize = new System.Drawing.Size(0, 21);
			mBottomTableLayoutPanel.Name = "mBottomTableLayoutPanel";
			mBottomTableLayoutPanel.RowCount = 2;
			mBottomTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			mBottomTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			mBottomTableLayoutPanel.Size = new System.Drawing.Size(594, 32);
			mBottomTableLayoutPanel.TabIndex = 4;
			mBottomSeparatorPanel.Anchor = System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			mBottomSeparatorPanel.BackColor = System.Drawing.SystemColors.ControlLight;
			mBottomTableLayoutPanel.SetColumnSpan(mBottomSeparatorPanel, 4);
			mBottomSeparatorPanel.Location = new System.Drawing.Point(0, 0);
			mBottomSeparatorPanel.Margin = new System.Windows.Forms.Padding(0);
			mBottomSeparatorPanel.Name = "mBottomSeparatorPanel";
			mBottomSeparatorPanel.Size = new System.Drawing.Size(594, 1);
			mBottomSeparatorPanel.TabIndex = 0;
			mToolStrip.AutoSize = false;
			mToolStrip.Font = new System.Drawing.Font("Tahoma", 9f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 238);
			mToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
			mToolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[2] { mImageContainer, mDisclaimerTitleLabel });
			mToolStrip.Location = new System.Drawing.Point(0, 0);
			mToolStrip.MinimumSize = new System.Drawing.Size(0, 48);
			mToolStrip.Name = "mToolStrip";
			mToolStrip.Padding = new System.Windows.Forms.Padding(0);
			mToolStrip.Size = new System.Drawing.Size(594, 48);
			mToolStrip.Stretch = true;
			mToolStrip.TabIndex = 5;
			mToolStrip.Text = "toolStrip1";
			mDisclaimerTitleLabel.Font = new System.Drawing.Font("Tahoma", 12f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 238);
			mDisclaimerTitleLabel.Name = "mDisclaimerTitleLabel";
			mDisclaimerTitleLabel.Size = new System.Drawing.Size(131, 45);
			mDisclaimerTitleLabel.Text = "Disclaimer Notice";
			mDisclaimerTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			mImageContainer.Image = Studio.View.Module.Security.Properties.Resources.FavoriteStar_FrontFacing24;
			mImageContainer.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			mImageContainer.Margin = new System.Windows.Forms.Padding(11, 1, 3, 2);
			mImageContainer.Name = "mImageContainer";
			mImageContainer.Size = new System.Drawing.Size(24, 45);
			mImageContainer.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay;
			base.AcceptButton = mOkButton;
			AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
			AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			AutoSize = true;
			BackColor = System.Drawing.Color.White;
			base.CancelButton = mCancelButton;
			base.ClientSize = new System.Drawing.Size(594, 372);
			Controls.Add(mContentTableLayoutPanel);
			Controls.Add(mToolStrip);
			Controls.Add(mBottomTableLayoutPanel);
			Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 238);
			FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = "DisclaimerDialog";
			ShowInTaskbar = false;
			StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			Text = "Tortenor Studio";
			TopMost = true;
			TransparencyKey = System.Drawing.Color.Yellow;
			FormClosed += new System.Windows.Forms.FormClosedEventHandler(DisclaimerDialog_FormClosed);
			mContentTableLayoutPanel.ResumeLayout(false);
			mBottomTableLayoutPanel.ResumeLayout(false);
			mToolStrip.ResumeLayout(false);
			mToolStrip.PerformLayout();
			ResumeLayout(false);
			PerformLayout();
		}
	}
}
