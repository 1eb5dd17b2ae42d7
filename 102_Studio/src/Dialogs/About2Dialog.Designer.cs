using System;
using System.Drawing;
using System.Diagnostics;
using System.Windows.Forms;
using Melrovex.Common;
using Melrovex.Globalization;
using System.Media;
using Studio.Properties;
using System.Drawing.Imaging;
using System.Threading;
using System.Globalization;
using System.ComponentModel;

namespace Studio.Dialogs
{
    public class About2Dialog : Form, Studio.View.Library.IView
    {
        private Bitmap[] mLogoFrames = new Bitmap[25];
        private int mCouter;
        private int mLogoFrame = 0;
        private int mInitialLogoPos = 0;

        #region SPECIAL METHODS
        public About2Dialog()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();

            // Animation preparation
            PrepareLogoAnimation();

            // Initial texts and colors
            SetupData();

            // Update the form text
            if (!DesignMode)
                ChangeLanguage(LanguageResources.Manager);
        }
        #endregion

        #region PROTECTED METHODS
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            switch (e.KeyCode)
            {
                case Keys.Return: ShowWebpage(); break;
                case Keys.Escape: Close(); break;
            }
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);

            this.SuspendLayout();
            mLeftPanel.SuspendLayout();

            // Initial sizes
            mLeftPanel.Size = this.Size;
            this.mLogoPictureBox.Top = (this.Height - this.mLogoPictureBox.Height) / 2;
            this.mLogoPictureBox.Left = (this.Width - this.mLogoPictureBox.Width) / 2;

            mLeftPanel.ResumeLayout();
            this.ResumeLayout();

            SystemSounds.Question.Play();
            mTimer.Start();
        }

        protected override void OnClosing(CancelEventArgs e)
        {
            base.OnClosing(e);
            mTimer.Stop();
        }
        #endregion

        #region PRIVATE METHODS
        private void PrepareLogoAnimation()
        {
            int blends = 7;
            float lightLevel = 0;
            float intensity = 1.0F / (mLogoFrames.Length - blends);

            // The first blends do not have any picture
            for (int i = 0; i < blends; i++)
                mLogoFrames[i] = new Bitmap(1, 1);

            // Prepare the rest of animation 
            using (Bitmap sourceImage = new Bitmap(Resources.Logo))
            {
                for (int i = blends; i < mLogoFrames.Length; i++)
                {
                    lightLevel += intensity;
                    Bitmap tintedImage = new Bitmap(sourceImage, sourceImage.Size);

                    using (Graphics g = Graphics.FromImage(tintedImage))
                    {
                        g.Clear(Color.Transparent);
                        ColorMatrix colorMatrix = new ColorMatrix();
                        colorMatrix.Matrix33 = lightLevel;

                        using (ImageAttributes imageAttributes = new ImageAttributes())
                        {
                            imageAttributes.SetColorMatrix(colorMatrix);
                            g.DrawImage(
                                sourceImage, 
                                new Rectangle(0, 0, sourceImage.Width, sourceImage.Height), 
                                0, 0, sourceImage.Width, sourceImage.Height, 
                                GraphicsUnit.Pixel, imageAttributes
                            );
                        }
                    }

                    mLogoFrames[i] = tintedImage;
                }
            }
        }

        private void AnimateLeftPanel() 
        {
            mTimer.Interval = 10;
            
            // Suspend the layout
            this.SuspendLayout();
            mLeftPanel.SuspendLayout();
            
            // Initialize the logo top position
            if (mInitialLogoPos == 0)
                mInitialLogoPos = mLogoPictureBox.Top;

            // Reduce the panel dimensions
            mLeftPanel.Width -= (ClientSize.Width - 110) / 10;
            mLogoPictureBox.Height -= mLogoPictureBox.Height / 10;
            mLogoPictureBox.Width -= mLogoPictureBox.Width / 10;
            mLogoPictureBox.Top -= mInitialLogoPos / 10;
            mLogoPictureBox.Left = (mLeftPanel.Width - mLogoPictureBox.Width) / 2;

            // The Animation End - Prepare for shrunken resizing
            if (mLeftPanel.Width <= 110)
            {
                mLeftPanel.Dock = DockStyle.Left;
                mTableLayoutPanel.Visible = true;
                mLogoPictureBox.Anchor = AnchorStyles.Top;

                mTimer.Interval = 100;
            }

            // Resume the layout
            mLeftPanel.ResumeLayout();
            this.ResumeLayout();
        }

        private void AnimateMainPanel() 
        {
            // The fading curve
            if (mCouter < 100)
                mCouter += 51; 
            else if (mCouter < 200)
                mCouter += 25;
            else
                mCouter += 12;

            if (mCouter <= 255)
            {
                // Linear transition for the texts
                Color leftColor = Color.FromArgb(mCouter, mCouter, mCouter);
                SetTitleColor(leftColor);
                SetDescriptionColor(leftColor);
                SetWarningColor(leftColor);
            }
            else
            {
                // Static transition for the texts
                mTimer.Stop();
                SetTitleColor(Color.White);
                SetDescriptionColor(Color.White);
                SetWarningColor(Color.White);
                Thread.Sleep(100);
                SetDescriptionColor(Color.LightGray);
                SetWarningColor(Color.Pink);
            }
        }
        
        private void AnimateLogo()
        {
            mLogoPictureBox.Image = mLogoFrames[mLogoFrame++];
        }

        private void SetDescriptionColor(Color color) 
        {
            mAssemblyVersionLabel.ForeColor = color;
            mBuildLabel.ForeColor = color;
            mCopyrightLabel.ForeColor = color;
            mCompanyNameLinkLabel.ForeColor = color;
            mCompanyNameLinkLabel.LinkColor = color;
        }

        private void SetWarningColor(Color color)
        {
            mCopyrightWarningLabel.ForeColor = color;
        }

        private void SetTitleColor(Color color) 
        {
            mProductNameLabel.ForeColor = color;
            mDescriptionLabel.ForeColor = color;
        }

        private void SetupData()
        {
            // Initializing
            mProductNameLabel.Text = VersionInfo.AssemblyTitle;
            mAssemblyVersionLabel.Text = string.Format(CultureInfo.InvariantCulture, "Product Version: {0}", VersionInfo.AssemblyVersion);
            mBuildLabel.Text = string.Format(CultureInfo.InvariantCulture, "Build: {0}", Application.ProductVersion);
            mCopyrightLabel.Text = VersionInfo.AssemblyCopyright;
            mCompanyNameLinkLabel.Text = VersionInfo.AssemblyCompany;
            mDescriptionLabel.Text = VersionInfo.AssemblyDescription;

            Color initialColor = Color.Black;
            mProductNameLabel.ForeColor = initialColor;
            mAssemblyVersionLabel.ForeColor = initialColor;
            mBuildLabel.ForeColor = initialColor;
            mCopyrightLabel.ForeColor = initialColor;
            mCompanyNameLinkLabel.ForeColor = initialColor;
            mCompanyNameLinkLabel.LinkColor = initialColor;
            mDescriptionLabel.ForeColor = initialColor;
            mCopyrightWarningLabel.ForeColor = initialColor;
            mCompanyNameLinkLabel.TabStop = false;

            mTableLayoutPanel.Visible = false;
            mLeftPanel.Dock = DockStyle.None;
        }

        private void ShowWebpage()
        {
            try
            {
                Process.Start(LanguageResources.GetString("CompanyWebPage"));
            }
            catch (Exception) { }
        }

        #endregion

        #region EVENT HANDLING METHODS
        private void OnTimerTick(object sender, EventArgs e)
        {
            if (mLogoFrame >= mLogoFrames.Length)
            {
                if (mTableLayoutPanel.Visible)
                    AnimateMainPanel();
                else
                    AnimateLeftPanel();
            }
            else
            {
                AnimateLogo();
            }
        }

        private void OnCompanyNameLinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            ShowWebpage();
            this.Focus();
        }
        #endregion

        #region IView Members

        public void ChangeLanguage(IResourceManager rm)
        {
            if (rm == null)
                return;

            // Title
            this.Text = string.Format(CultureInfo.InvariantCulture, "{0} {1}", rm.GetString("About"), VersionInfo.AssemblyTitle);
            mProductNameLabel.Text = rm.GetString("ProductName");

            // Version and build
            mAssemblyVersionLabel.Text = string.Format(CultureInfo.InvariantCulture, "{0} {1}", rm.GetString("Version"), VersionInfo.AssemblyVersionShortWithStage);
            mBuildLabel.Text = string.Format(CultureInfo.InvariantCulture, "{0} {1}", rm.GetString("Build"), Application.ProductVersion);

            // Copyright
            mCopyrightLabel.Text = LanguageResources.GetString("Copyright") + VersionInfo.AssemblyCopyright.Replace("Copyright", string.Empty);
            mCompanyNameLinkLabel.Text = VersionInfo.AssemblyCompany;

            // Description
            mDescriptionLabel.Text = LanguageResources.GetString("ProductDescription");
            mCopyrightWarningLabel.Text = LanguageResources.GetString("CopyrightWarning");
        }

        #endregion

        protected override void Dispose(bool disposing)
        {
            try {
                if (disposing && (components != null)) {
                    components.Dispose();
                }

                if (disposing)
                {
                    for (int i = 0; i < mLogoFrames.Length; i++)
                        mLogoFrames[i].Dispose();
                }
            } finally {
                base.Dispose(disposing);
            }
        }

        private IContainer components;
        private TableLayoutPanel mTableLayoutPanel;
        private PictureBox mLogoPictureBox;
        private Label mProductNameLabel;
        private Label mAssemblyVersionLabel;
        private Label mCopyrightLabel;
        private Label mBuildLabel;
        private Label mCopyrightWarningLabel;
        private Label mDescriptionLabel;
        private System.Windows.Forms.Timer mTimer;
        private LinkLabel mCompanyNameLinkLabel;
        private Panel mLeftPanel;

        private void InitializeComponent()
        {
            components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(About2Dialog));
            mTableLayoutPanel = new TableLayoutPanel();
            mProductNameLabel = new Label();
            mAssemblyVersionLabel = new Label();
            mCopyrightLabel = new Label();
            mBuildLabel = new Label();
            mCopyrightWarningLabel = new Label();
            mDescriptionLabel = new Label();
            mCompanyNameLinkLabel = new LinkLabel();
            mLogoPictureBox = new PictureBox();
            mTimer = new System.Windows.Forms.Timer(components);
            mLeftPanel = new Panel();
            mTableLayoutPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(mLogoPictureBox)).BeginInit();
            mLeftPanel.SuspendLayout();
            SuspendLayout();
            // 
            // mTableLayoutPanel
            // 
            mTableLayoutPanel.BackColor = Color.Transparent;
            mTableLayoutPanel.ColumnCount = 3;
            mTableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 14F));
            mTableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            mTableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 14F));
            mTableLayoutPanel.Controls.Add(mProductNameLabel, 1, 1);
            mTableLayoutPanel.Controls.Add(mAssemblyVersionLabel, 1, 5);
            mTableLayoutPanel.Controls.Add(mCopyrightLabel, 1, 9);
            mTableLayoutPanel.Controls.Add(mBuildLabel, 1, 7);
            mTableLayoutPanel.Controls.Add(mCopyrightWarningLabel, 1, 13);
            mTableLayoutPanel.Controls.Add(mDescriptionLabel, 1, 3);
            mTableLayoutPanel.Controls.Add(mCompanyNameLinkLabel, 1, 11);
            mTableLayoutPanel.Dock = DockStyle.Fill;
            mTableLayoutPanel.Location = new Point(264, 0);
            mTableLayoutPanel.Margin = new Padding(0);
            mTableLayoutPanel.Name = "mTableLayoutPanel";
            mTableLayoutPanel.RowCount = 15;
            mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 14F));
            mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 3F));
            mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 7F));
            mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 3F));
            mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 3F));
            mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 3F));
            mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 14F));
            mTableLayoutPanel.Size = new Size(270, 292);
            mTableLayoutPanel.TabIndex = 0;
            // 
            // mProductNameLabel
            // 
            mProductNameLabel.Dock = DockStyle.Fill;
            mProductNameLabel.Font = new Font("Verdana", 11.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(238)));
            mProductNameLabel.ForeColor = Color.White;
            mProductNameLabel.Location = new Point(17, 14);
            mProductNameLabel.Name = "mProductNameLabel";
            mProductNameLabel.Size = new Size(236, 32);
            mProductNameLabel.TabIndex = 0;
            mProductNameLabel.Text = "Product Name";
            mProductNameLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mAssemblyVersionLabel
            // 
            mAssemblyVersionLabel.AutoSize = true;
            mAssemblyVersionLabel.ForeColor = Color.FromArgb(224, 224, 224);
            mAssemblyVersionLabel.Location = new Point(26, 69);
            mAssemblyVersionLabel.Margin = new Padding(12, 0, 3, 0);
            mAssemblyVersionLabel.Name = "mAssemblyVersionLabel";
            mAssemblyVersionLabel.Size = new Size(94, 13);
            mAssemblyVersionLabel.TabIndex = 0;
            mAssemblyVersionLabel.Text = "Assembly Version:";
            mAssemblyVersionLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mCopyrightLabel
            // 
            mCopyrightLabel.AutoSize = true;
            mCopyrightLabel.ForeColor = Color.FromArgb(224, 224, 224);
            mCopyrightLabel.Location = new Point(26, 101);
            mCopyrightLabel.Margin = new Padding(12, 0, 3, 0);
            mCopyrightLabel.Name = "mCopyrightLabel";
            mCopyrightLabel.Size = new Size(54, 13);
            mCopyrightLabel.TabIndex = 0;
            mCopyrightLabel.Text = "Copyright";
            mCopyrightLabel.TextAlign = ContentAlignment.MiddleLeft;
            mCopyrightLabel.UseMnemonic = false;
            // 
            // mBuildLabel
            // 
            mBuildLabel.AutoSize = true;
            mBuildLabel.ForeColor = Color.FromArgb(224, 224, 224);
            mBuildLabel.Location = new Point(26, 85);
            mBuildLabel.Margin = new Padding(12, 0, 3, 0);
            mBuildLabel.Name = "mBuildLabel";
            mBuildLabel.Size = new Size(33, 13);
            mBuildLabel.TabIndex = 0;
            mBuildLabel.Text = "Build:";
            mBuildLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mCopyrightWarningLabel
            // 
            mCopyrightWarningLabel.AutoSize = true;
            mCopyrightWarningLabel.Dock = DockStyle.Fill;
            mCopyrightWarningLabel.Font = new Font("Verdana", 7.2F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
            mCopyrightWarningLabel.ForeColor = Color.FromArgb(255, 192, 192);
            mCopyrightWarningLabel.Location = new Point(20, 266);
            mCopyrightWarningLabel.Margin = new Padding(6, 0, 3, 0);
            mCopyrightWarningLabel.Name = "mCopyrightWarningLabel";
            mCopyrightWarningLabel.Padding = new Padding(3, 0, 0, 0);
            mCopyrightWarningLabel.Size = new Size(233, 12);
            mCopyrightWarningLabel.TabIndex = 0;
            mCopyrightWarningLabel.Text = "...";
            mCopyrightWarningLabel.TextAlign = ContentAlignment.MiddleLeft;
            mCopyrightWarningLabel.UseMnemonic = false;
            // 
            // mDescriptionLabel
            // 
            mDescriptionLabel.AutoSize = true;
            mDescriptionLabel.Dock = DockStyle.Fill;
            mDescriptionLabel.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
            mDescriptionLabel.ForeColor = Color.White;
            mDescriptionLabel.Location = new Point(20, 49);
            mDescriptionLabel.Margin = new Padding(6, 0, 3, 0);
            mDescriptionLabel.Name = "mDescriptionLabel";
            mDescriptionLabel.Size = new Size(233, 13);
            mDescriptionLabel.TabIndex = 13;
            mDescriptionLabel.Text = "...";
            mDescriptionLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mCompanyNameLinkLabel
            // 
            mCompanyNameLinkLabel.AutoSize = true;
            mCompanyNameLinkLabel.ForeColor = Color.FromArgb(224, 224, 224);
            mCompanyNameLinkLabel.LinkBehavior = LinkBehavior.HoverUnderline;
            mCompanyNameLinkLabel.LinkColor = Color.FromArgb(224, 224, 224);
            mCompanyNameLinkLabel.Location = new Point(26, 117);
            mCompanyNameLinkLabel.Margin = new Padding(12, 0, 3, 0);
            mCompanyNameLinkLabel.Name = "mCompanyNameLinkLabel";
            mCompanyNameLinkLabel.Size = new Size(52, 13);
            mCompanyNameLinkLabel.TabIndex = 16;
            mCompanyNameLinkLabel.TabStop = true;
            mCompanyNameLinkLabel.Text = "Company";
            mCompanyNameLinkLabel.UseMnemonic = false;
            mCompanyNameLinkLabel.LinkClicked += new LinkLabelLinkClickedEventHandler(OnCompanyNameLinkClicked);
            // 
            // mLogoPictureBox
            // 
            mLogoPictureBox.BackColor = Color.White;
            mLogoPictureBox.Location = new Point(7, 16);
            mLogoPictureBox.Margin = new Padding(7);
            mLogoPictureBox.Name = "mLogoPictureBox";
            mLogoPictureBox.Size = new Size(250, 250);
            mLogoPictureBox.SizeMode = PictureBoxSizeMode.StretchImage;
            mLogoPictureBox.TabIndex = 12;
            mLogoPictureBox.TabStop = false;
            // 
            // mTimer
            // 
            mTimer.Enabled = true;
            mTimer.Interval = 50;
            mTimer.Tick += new EventHandler(OnTimerTick);
            // 
            // mLeftPanel
            // 
            mLeftPanel.AutoSize = true;
            mLeftPanel.BackColor = Color.White;
            mLeftPanel.Controls.Add(mLogoPictureBox);
            mLeftPanel.Dock = DockStyle.Left;
            mLeftPanel.Location = new Point(0, 0);
            mLeftPanel.Margin = new Padding(0);
            mLeftPanel.MinimumSize = new Size(110, 0);
            mLeftPanel.Name = "mLeftPanel";
            mLeftPanel.Size = new Size(264, 292);
            mLeftPanel.TabIndex = 17;
            // 
            // About2Dialog
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            AutoSize = true;
            BackColor = Color.Black;
            ClientSize = new Size(534, 292);
            Controls.Add(mTableLayoutPanel);
            Controls.Add(mLeftPanel);
            DoubleBuffered = true;
            Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
            FormBorderStyle = FormBorderStyle.FixedDialog;
            Icon = Studio.Properties.Resources.studioIcon;
            KeyPreview = true;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "About2Dialog";
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "About Tortenor Studio";
            mTableLayoutPanel.ResumeLayout(false);
            mTableLayoutPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(mLogoPictureBox)).EndInit();
            mLeftPanel.ResumeLayout(false);
            ResumeLayout(false);
            PerformLayout();

        }
    }
}
