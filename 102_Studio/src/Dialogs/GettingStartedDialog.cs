/*
 * Shows a fixed-size welcome dialog with an icon, a title, four text rows and a link, then swaps
 * the built-in English text for strings looked up by key. The constructor builds the controls and
 * hands the link to a named command. OnLoad localizes before base.OnLoad runs.
 */
using Melrovex.Globalization;
using Studio.Infrastructure;
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Studio.Properties;

namespace Studio.Dialogs
{
	public class GettingStartedDialog : Form
	{
		private IContainer components = null;

		private TableLayoutPanel mTableLayoutPanel;

		private LinkLabel mMoreInfoLink;

		private Label mFeaturesInclude2;

		private Label mFeaturesInclude;

		private Label mMiCOMS1StudioCatersBoth;

		private Label mMiCOMS1StudioEnablesYouToManageTheFennoZaDevices;

		private Label mTitleLabel;

		private PictureBox mPictureBox;

		public GettingStartedDialog()
		{
			InitializeComponent();
			// This must follow InitializeComponent, which is what creates mMoreInfoLink.
			CommandManager.GetCommand("DocumentHelpShow").InvokerAdd(mMoreInfoLink);
		}

		protected override void OnLoad(EventArgs e)
		{
			// Called first so that Load event handlers already see the translated text.
			ChangeLanguage();
			base.OnLoad(e);
		}

		/// <summary>
		/// Public, so it can be called again to refresh the text when the language changes.
		/// </summary>
		public void ChangeLanguage()
		{
			mMiCOMS1StudioEnablesYouToManageTheFennoZaDevices.Text = LanguageResources.GetString("MiCOMS1StudioEnablesYouToManageTheFennoZaDevices");
			mMiCOMS1StudioCatersBoth.Text = LanguageResources.GetString("MiCOMS1StudioCatersBoth");
			mTitleLabel.Text = LanguageResources.GetString("WelcomeToMelrovexTDMiCOMS1Studio");
			mFeaturesInclude.Text = LanguageResources.GetString("FeaturesInclude");
			mFeaturesInclude2.Text = LanguageResources.GetString("FeaturesInclude2");
			mMoreInfoLink.Text = LanguageResources.GetString("LearnMore");
			base.Text = LanguageResources.GetString("GettingStarted");
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// The title and icon sit directly on the form. The four text labels and the link are
		/// stacked in one column of the table, in rows 0 to 4.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Studio.Dialogs.GettingStartedDialog));
			this.mTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
			this.mMoreInfoLink = new System.Windows.Forms.LinkLabel();
			this.mFeaturesInclude2 = new System.Windows.Forms.Label();
			this.mFeaturesInclude = new System.Windows.Forms.Label();
			this.mMiCOMS1StudioCatersBoth = new System.Windows.Forms.Label();
			this.mMiCOMS1StudioEnablesYouToManageTheFennoZaDevices = new System.Windows.Forms.Label();
			this.mTitleLabel = new System.Windows.Forms.Label();
			this.mPictureBox = new System.Windows.Forms.PictureBox();
			this.mTableLayoutPanel.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.mPictureBox)).BeginInit();
			base.SuspendLayout();
			this.mTableLayoutPanel.AutoSize = true;
			this.mTableLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.mTableLayoutPanel.BackColor = System.Drawing.Color.Transparent;
			this.mTableLayoutPanel.ColumnCount = 1;
			this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.mTableLayoutPanel.Controls.Add(this.mMoreInfoLink, 0, 4);
			this.mTableLayoutPanel.Controls.Add(this.mFeaturesInclude2, 0, 3);
			this.mTableLayoutPanel.Controls.Add(this.mFeaturesInclude, 0, 2);
			this.mTableLayoutPanel.Controls.Add(this.mMiCOMS1StudioCatersBoth, 0, 1);
			this.mTableLayoutPanel.Controls.Add(this.mMiCOMS1StudioEnablesYouToManageTheFennoZaDevices, 0, 0);
			this.mTableLayoutPanel.Location = new System.Drawing.Point(64, 60);
			this.mTableLayoutPanel.Name = "mTableLayoutPanel";
			this.mTableLayoutPanel.RowCount = 5;
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 61f));
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20f));
			this.mTableLayoutPanel.Size = new System.Drawing.Size(547, 308);
			this.mTableLayoutPanel.TabIndex = 14;
			this.mMoreInfoLink.Cursor = System.Windows.Forms.Cursors.Hand;
			this.mMoreInfoLink.Image = Studio.Properties.Resources.PendingRequest_24x24_72;
			this.mMoreInfoLink.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.mMoreInfoLink.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline;
			this.mMoreInfoLink.Location = new System.Drawing.Point(3, 266);
			this.mMoreInfoLink.Name = "mMoreInfoLink";
			this.mMoreInfoLink.Padding = new System.Windows.Forms.Padding(28, 0, 0, 0);
			this.mMoreInfoLink.Size = new System.Drawing.Size(541, 42);
			this.mMoreInfoLink.TabIndex = 9;
			this.mMoreInfoLink.TabStop = true;
			this.mMoreInfoLink.Text = "Learn more...";
			this.mMoreInfoLink.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.mFeaturesInclude2.Location = new System.Drawing.Point(3, 152);
			this.mFeaturesInclude2.Margin = new System.Windows.Forms.Padding(3, 7, 3, 14);
			this.mFeaturesInclude2.Name = "mFeaturesInclude2";
			this.mFeaturesInclude2.Size = new System.Drawing.Size(541, 100);
			this.mFeaturesInclude2.TabIndex = 5;
			this.mFeaturesInclude2.Text = resources.GetString("mFeaturesInclude2.Text");
			this.mFeaturesInclude.AutoSize = true;
			this.mFeaturesInclude.Font = new System.Drawing.Font("Verdana", 11.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 238);
			this.mFeaturesInclude.Location = new System.Drawing.Point(3, 127);
			this.mFeaturesInclude.Name = "mFeaturesInclude";
			this.mFeaturesInclude.Size = new System.Drawing.Size(135, 18);
			this.mFeaturesInclude.TabIndex = 8;
			this.mFeaturesInclude.Text = "Features include:";
			this.mMiCOMS1StudioCatersBoth.Location = new System.Drawing.Point(3, 68);
			this.mMiCOMS1StudioCatersBoth.Margin = new System.Windows.Forms.Padding(3, 7, 3, 14);
			this.mMiCOMS1StudioCatersBoth.Name = "mMiCOMS1StudioCatersBoth";
			this.mMiCOMS1StudioCatersBoth.Size = new System.Drawing.Size(541, 45);
			this.mMiCOMS1StudioCatersBoth.TabIndex = 6;
			this.mMiCOMS1StudioCatersBoth.Text = "Tortenor Studio caters both to users seeking basic functionality as well as advanced users requiring a broad range of options. ";
			this.mMiCOMS1StudioEnablesYouToManageTheFennoZaDevices.BackColor = System.Drawing.Color.Transparent;
			this.mMiCOMS1StudioEnablesYouToManageTheFennoZaDevices.Location = new System.Drawing.Point(3, 7);
			this.mMiCOMS1StudioEnablesYouToManageTheFennoZaDevices.Margin = new System.Windows.Forms.Padding(3, 7, 3, 0);
			this.mMiCOMS1StudioEnablesYouToManageTheFennoZaDevices.Name = "mMiCOMS1StudioEnablesYouToManageTheFennoZaDevices";
			this.mMiCOMS1StudioEnablesYouToManageTheFennoZaDevices.Size = new System.Drawing.Size(541, 54);
			this.mMiCOMS1StudioEnablesYouToManageTheFennoZaDevices.TabIndex = 4;
			this.mMiCOMS1StudioEnablesYouToManageTheFennoZaDevices.Text = resources.GetString("mMiCOMS1StudioEnablesYouToManageTheFennoZaDevices.Text");
			this.mMiCOMS1StudioEnablesYouToManageTheFennoZaDevices.UseMnemonic = false;
			this.mTitleLabel.AutoSize = true;
			this.mTitleLabel.BackColor = System.Drawing.Color.Transparent;
			this.mTitleLabel.Font = new System.Drawing.Font("Verdana", 15.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 238);
			this.mTitleLabel.ForeColor = System.Drawing.Color.FromArgb(0, 0, 64);
			this.mTitleLabel.Location = new System.Drawing.Point(59, 25);
			this.mTitleLabel.Margin = new System.Windows.Forms.Padding(3, 16, 3, 7);
			this.mTitleLabel.Name = "mTitleLabel";
			this.mTitleLabel.Size = new System.Drawing.Size(309, 25);
			this.mTitleLabel.TabIndex = 12;
			this.mTitleLabel.Text = "Welcome to Tortenor Studio.";
			this.mTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.mTitleLabel.UseMnemonic = false;
			this.mPictureBox.BackColor = System.Drawing.Color.Transparent;
			this.mPictureBox.Image = Studio.Properties.Resources.IconInfo_32x32;
			this.mPictureBox.Location = new System.Drawing.Point(17, 22);
			this.mPictureBox.Margin = new System.Windows.Forms.Padding(7);
			this.mPictureBox.Name = "mPictureBox";
			this.mPictureBox.Size = new System.Drawing.Size(32, 32);
			this.mPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.mPictureBox.TabIndex = 13;
			this.mPictureBox.TabStop = false;
			base.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
			base.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.BackgroundImage = Studio.Properties.Resources.dots2;
			this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
			base.ClientSize = new System.Drawing.Size(630, 385);
			base.Controls.Add(this.mTableLayoutPanel);
			base.Controls.Add(this.mTitleLabel);
			base.Controls.Add(this.mPictureBox);
			base.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			base.MaximizeBox = false;
			base.MinimizeBox = false;
			base.Name = "GettingStartedDialog";
			base.ShowIcon = false;
			this.Text = "Getting Started";
			this.mTableLayoutPanel.ResumeLayout(false);
			this.mTableLayoutPanel.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.mPictureBox)).EndInit();
			base.ResumeLayout(false);
			base.PerformLayout();
		}
	}
}
