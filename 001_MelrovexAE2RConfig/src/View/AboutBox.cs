/*
 * Shows an about dialog that plays a three-stage intro, all driven by one WinForms timer. The
 * constructor builds 25 logo frames and fills the labels with assembly information in black on the
 * black form, with the info table hidden. Once the form is shown, the logo is centred across the
 * whole window and the timer starts. Each tick shows the next logo frame, then shrinks the left
 * panel and logo towards the left edge until the table appears, then fades the label text from
 * black towards white. Return opens a web page and Escape closes the dialog.
 */
using Melrovex.AE2RConfig.View;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.Threading;
using System.Windows.Forms;

namespace Melrovex.AE2RConfig.View
{
    public class AboutBox : Form
    {
        /// <summary>
        /// Grey level used for the text fade; it grows each fade tick until it passes 255.
        /// </summary>
        private int mCouter;
        /// <summary>
        /// Index of the next logo frame to show; once it reaches the array length, the logo stage
        /// is over.
        /// </summary>
        private int mLogoFrame;
        /// <summary>
        /// Logo Top captured on the first shrink tick; zero means not yet captured, so a captured
        /// Top of 0 is re-read on every tick.
        /// </summary>
        private int mInitialLogoPos;
        private IContainer components;
        private TableLayoutPanel mTableLayoutPanel;
        private PictureBox mLogoPictureBox;
        private Label mProductNameLabel;
        private Label mAssemblyVersionLabel;
        private Label mCopyrightLabel;
        private Label mBuildLabel;
        private Label mCopyrightWarningLabel;
        private Label mDescriptionLabel;
        private Label mCopyrightWarningTitleLabel;
        private System.Windows.Forms.Timer mTimer;

        /// <summary>
        /// All 25 slots are filled in the constructor and disposed in Dispose.
        /// </summary>
        private readonly Bitmap[] mLogoFrames = new Bitmap[25];
        private LinkLabel mCompanyNameLinkLabel;
        private Panel mLeftPanel;

        public AboutBox()
        {
            this.InitializeComponent();

            this.PrepareLogoAnimation();
            this.SetupData();
        }

        /// <summary>
        /// KeyPreview is set on the form, so these keys arrive here even when a child control has
        /// focus.
        /// </summary>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);

            switch (e.KeyCode)
            {
                case Keys.Return:
                    this.ShowWebpage();
                    break;
                case Keys.Escape:
                    this.Close();
                    break;
            }
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);

            this.SuspendLayout();
            this.mLeftPanel.SuspendLayout();

            // The panel temporarily covers the whole form so the logo is centred in the full
            // window before the shrink stage.
            this.mLeftPanel.Size = this.Size;
            this.mLogoPictureBox.Top = (this.Height - this.mLogoPictureBox.Height) / 2;
            this.mLogoPictureBox.Left = (this.Width - this.mLogoPictureBox.Width) / 2;

            this.mLeftPanel.ResumeLayout();
            this.ResumeLayout();

            this.mTimer.Start();
        }

        protected override void OnClosing(CancelEventArgs e)
        {
            base.OnClosing(e);

            this.mTimer.Stop();
        }

        private void OnTimerTick(object sender, EventArgs e)
        {
            // Stage order: first the logo frames, then the panel shrink while the table is hidden,
            // then the fade once AnimateLeftPanel has made the table visible.
            if (this.mLogoFrame < this.mLogoFrames.Length)
            {
                this.AnimateLogo();
                return;
            }

            if (this.mTableLayoutPanel.Visible)
            {
                this.AnimateMainPanel();
                return;
            }

            this.AnimateLeftPanel();
        }

        private void OnCompanyNameLinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            this.ShowWebpage();
            // Gives focus back to the form after the link click.
            this.Focus();
        }

        private void PrepareLogoAnimation()
        {
            // The first 7 frames are blank, which delays the logo's appearance by 7 ticks.
            const int frameWaitingCount = 7;

            float param = 0;
            // With 25 frames this is 1/18, so frames 7 to 24 get alpha 1/18, 2/18 up to 18/18.
            float step = 1f / (this.mLogoFrames.Length - frameWaitingCount);

            for (var i = 0; i < frameWaitingCount; i++) // waiting frame, do not use the transparent ones
            {
                this.mLogoFrames[i] = new Bitmap(1, 1);
            }

            using (var image = new Bitmap(Properties.Resources.Logo))
            {
                for (var i = frameWaitingCount; i < this.mLogoFrames.Length; i++)
                {
                    param = param + step;

                    // Copies the logo at full size, then the copy is cleared and redrawn with its
                    // alpha scaled.
                    var transparentImage = new Bitmap(image, image.Size);
                    using (var gfx = Graphics.FromImage(transparentImage))
                    {
                        gfx.Clear(Color.Transparent);

                        var colorMatrix = new ColorMatrix();
                        // Matrix33 multiplies each pixel's alpha channel by param.
                        colorMatrix.Matrix33 = param;

                        using (var imageAttribute = new ImageAttributes())
                        {
                            imageAttribute.SetColorMatrix(colorMatrix);
                            gfx.DrawImage(image, new Rectangle(0, 0, image.Width, image.Height), 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, imageAttribute);
                        }
                    }

                    this.mLogoFrames[i] = transparentImage;
                }
            }
        }

        private void AnimateLeftPanel()
        {
            this.mTimer.Interval = 10;

            this.SuspendLayout();
            this.mLeftPanel.SuspendLayout();

            if (this.mInitialLogoPos == 0)
            {
                this.mInitialLogoPos = this.mLogoPictureBox.Top;
            }

            // Each tick removes a tenth of (client width minus 110). With a 534-pixel client
            // width, that is 42 pixels per tick.
            this.mLeftPanel.Width = this.mLeftPanel.Width - ((this.ClientSize.Width - 110) / 10);
            // The logo loses 10% of its current size each tick, for example 250 to 225 to 203.
            this.mLogoPictureBox.Height = this.mLogoPictureBox.Height - (this.mLogoPictureBox.Height / 10);
            this.mLogoPictureBox.Width = this.mLogoPictureBox.Width - (this.mLogoPictureBox.Width / 10);
            // Moves up by a tenth of the starting Top each tick, so after ten ticks it would reach
            // the top.
            this.mLogoPictureBox.Top = this.mLogoPictureBox.Top - (this.mInitialLogoPos / 10);
            this.mLogoPictureBox.Left = (this.mLeftPanel.Width - this.mLogoPictureBox.Width) / 2;

            // At 110 pixels, which is also the panel's MinimumSize, the panel docks left and the
            // table shows. That switches OnTimerTick to the fade stage, which runs at a slower
            // interval.
            if (this.mLeftPanel.Width <= 110)
            {
                this.mLeftPanel.Dock = DockStyle.Left;
                this.mTableLayoutPanel.Visible = true;
                this.mLogoPictureBox.Anchor = AnchorStyles.Top;
                this.mTimer.Interval = 100;
            }

            this.mLeftPanel.ResumeLayout();
            this.ResumeLayout();
        }

        private void AnimateMainPanel()
        {
            // Starting from 0, the counter runs 51, 102, 127, 152, 177, 202, 214, 226, 238, 250,
            // then 262 ends the fade.
            if (this.mCouter < 100)
                this.mCouter += 51;
            else if (this.mCouter < 200)
                this.mCouter += 25;
            else
                this.mCouter += 12;

            // The guard keeps the value within FromArgb's 0 to 255 range.
            if (this.mCouter <= 255)
            {
                var color = Color.FromArgb(this.mCouter, this.mCouter, this.mCouter);

                this.SetTitleColor(color);
                this.SetDescriptionColor(color);
                this.SetWarningColor(color);
            }
            else
            {
                // The final step stops the timer and sets white, then blocks the UI thread for 100
                // ms before applying the last grey and pink colours.
                this.mTimer.Stop();
                this.SetTitleColor(Color.White);
                this.SetDescriptionColor(Color.White);
                this.SetWarningColor(Color.White);

                Thread.Sleep(100);
                this.SetDescriptionColor(Color.LightGray);
                this.SetWarningColor(Color.Pink);
            }
        }

        private void AnimateLogo()
        {
            // The post-increment advances to the next frame for the following tick.
            this.mLogoPictureBox.Image = this.mLogoFrames[this.mLogoFrame++];
        }

        private void SetDescriptionColor(Color color)
        {
            this.mAssemblyVersionLabel.ForeColor = color;
            this.mBuildLabel.ForeColor = color;
            this.mCopyrightLabel.ForeColor = color;
            this.mCompanyNameLinkLabel.ForeColor = color;
            // A LinkLabel draws its link text with LinkColor, so ForeColor alone would not
            // recolour it.
            this.mCompanyNameLinkLabel.LinkColor = color;
        }

        private void SetWarningColor(Color color)
        {
            this.mCopyrightWarningTitleLabel.ForeColor = color;
            this.mCopyrightWarningLabel.ForeColor = color;
        }

        private void SetTitleColor(Color color)
        {
            this.mProductNameLabel.ForeColor = color;
            this.mDescriptionLabel.ForeColor = color;
        }

        private void SetupData()
        {
            this.mProductNameLabel.Text = AssemblyInformation.AssemblyTitle;
            this.mAssemblyVersionLabel.Text = String.Format(System.Globalization.CultureInfo.InvariantCulture, "Product Version: {0}", AssemblyInformation.AssemblyVersion);
            this.mBuildLabel.Text = String.Format(System.Globalization.CultureInfo.InvariantCulture, "Build: {0}", AssemblyInformation.Build);
            this.mCopyrightLabel.Text = AssemblyInformation.AssemblyCopyright;
            this.mCompanyNameLinkLabel.Text = AssemblyInformation.AssemblyCompany;
            this.mDescriptionLabel.Text = AssemblyInformation.AssemblyDescription;

            // Black text on the black form background keeps the labels invisible until the fade.
            Color color = Color.Black;

            this.mProductNameLabel.ForeColor = color;
            this.mAssemblyVersionLabel.ForeColor = color;
            this.mBuildLabel.ForeColor = color;
            this.mCopyrightLabel.ForeColor = color;
            this.mCompanyNameLinkLabel.ForeColor = color;
            this.mCompanyNameLinkLabel.LinkColor = color;
            this.mDescriptionLabel.ForeColor = color;
            this.mCopyrightWarningLabel.ForeColor = color;
            this.mCopyrightWarningTitleLabel.ForeColor = color;
            this.mCompanyNameLinkLabel.TabStop = false;

            // The table stays hidden, and the panel stays undocked, so OnShown can size the panel
            // to the form and AnimateLeftPanel can shrink its width. Docking is restored at the
            // end of the shrink.
            this.mTableLayoutPanel.Visible = false;
            this.mLeftPanel.Dock = DockStyle.None;
        }

        private void ShowWebpage()
        {
            const string url = @"http://www.company.example/";

            try
            {
                // Any exception from launching the URL is swallowed, so a failed launch leaves the
                // dialog running.
                Process.Start(url);
            }
            catch (Exception)
            {
                // Whatever could happen during the Process.Start, no consequences on the application 
            }
        }

        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && (this.components != null))
                {
                    this.components.Dispose();
                }

                if (disposing)
                {
                    // The frames are created by this form and disposed here along with it.
                    for (var i = 0; i < this.mLogoFrames.Length; i++)
                    {
                        this.mLogoFrames[i].Dispose();
                    }
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AboutBox));
            this.mTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.mProductNameLabel = new System.Windows.Forms.Label();
            this.mAssemblyVersionLabel = new System.Windows.Forms.Label();
            this.mCopyrightLabel = new System.Windows.Forms.Label();
            this.mBuildLabel = new System.Windows.Forms.Label();
            this.mCopyrightWarningLabel = new System.Windows.Forms.Label();
            this.mDescriptionLabel = new System.Windows.Forms.Label();
            this.mCopyrightWarningTitleLabel = new System.Windows.Forms.Label();
            this.mCompanyNameLinkLabel = new System.Windows.Forms.LinkLabel();
            this.mLogoPictureBox = new System.Windows.Forms.PictureBox();
            this.mTimer = new System.Windows.Forms.Timer(this.components);
            this.mLeftPanel = new System.Windows.Forms.Panel();
            this.mTableLayoutPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mLogoPictureBox)).BeginInit();
            this.mLeftPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // mTableLayoutPanel
            // 
            this.mTableLayoutPanel.BackColor = System.Drawing.Color.Transparent;
            this.mTableLayoutPanel.ColumnCount = 3;
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 14F));
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 14F));
            this.mTableLayoutPanel.Controls.Add(this.mProductNameLabel, 1, 1);
            this.mTableLayoutPanel.Controls.Add(this.mAssemblyVersionLabel, 1, 5);
            this.mTableLayoutPanel.Controls.Add(this.mCopyrightLabel, 1, 9);
            this.mTableLayoutPanel.Controls.Add(this.mBuildLabel, 1, 7);
            this.mTableLayoutPanel.Controls.Add(this.mCopyrightWarningLabel, 1, 14);
            this.mTableLayoutPanel.Controls.Add(this.mDescriptionLabel, 1, 3);
            this.mTableLayoutPanel.Controls.Add(this.mCopyrightWarningTitleLabel, 1, 13);
            this.mTableLayoutPanel.Controls.Add(this.mCompanyNameLinkLabel, 1, 11);
            this.mTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mTableLayoutPanel.Location = new System.Drawing.Point(264, 0);
            this.mTableLayoutPanel.Margin = new System.Windows.Forms.Padding(0);
            this.mTableLayoutPanel.Name = "mTableLayoutPanel";
            this.mTableLayoutPanel.RowCount = 16;
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 14F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 3F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 3F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 3F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 3F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 14F));
            this.mTableLayoutPanel.Size = new System.Drawing.Size(270, 292);
            this.mTableLayoutPanel.TabIndex = 0;
            // 
            // mProductNameLabel
            // 
            this.mProductNameLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mProductNameLabel.Font = new System.Drawing.Font("Verdana", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mProductNameLabel.ForeColor = System.Drawing.Color.White;
            this.mProductNameLabel.Location = new System.Drawing.Point(17, 14);
            this.mProductNameLabel.Name = "mProductNameLabel";
            this.mProductNameLabel.Size = new System.Drawing.Size(236, 32);
            this.mProductNameLabel.TabIndex = 0;
            this.mProductNameLabel.Text = "Product Name";
            this.mProductNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mAssemblyVersionLabel
            // 
            this.mAssemblyVersionLabel.AutoSize = true;
            this.mAssemblyVersionLabel.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.mAssemblyVersionLabel.Location = new System.Drawing.Point(26, 69);
            this.mAssemblyVersionLabel.Margin = new System.Windows.Forms.Padding(12, 0, 3, 0);
            this.mAssemblyVersionLabel.Name = "mAssemblyVersionLabel";
            this.mAssemblyVersionLabel.Size = new System.Drawing.Size(94, 13);
            this.mAssemblyVersionLabel.TabIndex = 0;
            this.mAssemblyVersionLabel.Text = "Assembly Version:";
            this.mAssemblyVersionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mCopyrightLabel
            // 
            this.mCopyrightLabel.AutoSize = true;
            this.mCopyrightLabel.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.mCopyrightLabel.Location = new System.Drawing.Point(26, 101);
            this.mCopyrightLabel.Margin = new System.Windows.Forms.Padding(12, 0, 3, 0);
            this.mCopyrightLabel.Name = "mCopyrightLabel";
            this.mCopyrightLabel.Size = new System.Drawing.Size(54, 13);
            this.mCopyrightLabel.TabIndex = 0;
            this.mCopyrightLabel.Text = "Copyright";
            this.mCopyrightLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mCopyrightLabel.UseMnemonic = false;
            // 
            // mBuildLabel
            // 
            this.mBuildLabel.AutoSize = true;
            this.mBuildLabel.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.mBuildLabel.Location = new System.Drawing.Point(26, 85);
            this.mBuildLabel.Margin = new System.Windows.Forms.Padding(12, 0, 3, 0);
            this.mBuildLabel.Name = "mBuildLabel";
            this.mBuildLabel.Size = new System.Drawing.Size(33, 13);
            this.mBuildLabel.TabIndex = 0;
            this.mBuildLabel.Text = "Build:";
            this.mBuildLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mCopyrightWarningLabel
            // 
            this.mCopyrightWarningLabel.AutoSize = true;
            this.mCopyrightWarningLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mCopyrightWarningLabel.Font = new System.Drawing.Font("Verdana", 7.2F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mCopyrightWarningLabel.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(192)))));
            this.mCopyrightWarningLabel.Location = new System.Drawing.Point(20, 182);
            this.mCopyrightWarningLabel.Margin = new System.Windows.Forms.Padding(6, 0, 3, 0);
            this.mCopyrightWarningLabel.Name = "mCopyrightWarningLabel";
            this.mCopyrightWarningLabel.Padding = new System.Windows.Forms.Padding(3, 0, 0, 0);
            this.mCopyrightWarningLabel.Size = new System.Drawing.Size(233, 96);
            this.mCopyrightWarningLabel.TabIndex = 0;
            this.mCopyrightWarningLabel.Text = resources.GetString("mCopyrightWarningLabel.Text");
            this.mCopyrightWarningLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mCopyrightWarningLabel.UseMnemonic = false;
            // 
            // mDescriptionLabel
            // 
            this.mDescriptionLabel.AutoSize = true;
            this.mDescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mDescriptionLabel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mDescriptionLabel.ForeColor = System.Drawing.Color.White;
            this.mDescriptionLabel.Location = new System.Drawing.Point(20, 49);
            this.mDescriptionLabel.Margin = new System.Windows.Forms.Padding(6, 0, 3, 0);
            this.mDescriptionLabel.Name = "mDescriptionLabel";
            this.mDescriptionLabel.Size = new System.Drawing.Size(233, 13);
            this.mDescriptionLabel.TabIndex = 13;
            this.mDescriptionLabel.Text = "...";
            this.mDescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mCopyrightWarningTitleLabel
            // 
            this.mCopyrightWarningTitleLabel.AutoSize = true;
            this.mCopyrightWarningTitleLabel.Font = new System.Drawing.Font("Verdana", 7.2F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mCopyrightWarningTitleLabel.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(192)))));
            this.mCopyrightWarningTitleLabel.Location = new System.Drawing.Point(17, 170);
            this.mCopyrightWarningTitleLabel.Name = "mCopyrightWarningTitleLabel";
            this.mCopyrightWarningTitleLabel.Size = new System.Drawing.Size(56, 12);
            this.mCopyrightWarningTitleLabel.TabIndex = 15;
            this.mCopyrightWarningTitleLabel.Text = "Warning:";
            // 
            // mCompanyNameLinkLabel
            // 
            this.mCompanyNameLinkLabel.AutoSize = true;
            this.mCompanyNameLinkLabel.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.mCompanyNameLinkLabel.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline;
            this.mCompanyNameLinkLabel.LinkColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.mCompanyNameLinkLabel.Location = new System.Drawing.Point(26, 117);
            this.mCompanyNameLinkLabel.Margin = new System.Windows.Forms.Padding(12, 0, 3, 0);
            this.mCompanyNameLinkLabel.Name = "mCompanyNameLinkLabel";
            this.mCompanyNameLinkLabel.Size = new System.Drawing.Size(52, 13);
            this.mCompanyNameLinkLabel.TabIndex = 16;
            this.mCompanyNameLinkLabel.TabStop = true;
            this.mCompanyNameLinkLabel.Text = "Company";
            this.mCompanyNameLinkLabel.UseMnemonic = false;
            this.mCompanyNameLinkLabel.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.OnCompanyNameLinkClicked);
            // 
            // mLogoPictureBox
            // 
            this.mLogoPictureBox.BackColor = System.Drawing.Color.White;
            this.mLogoPictureBox.Location = new System.Drawing.Point(7, 16);
            this.mLogoPictureBox.Margin = new System.Windows.Forms.Padding(7);
            this.mLogoPictureBox.Name = "mLogoPictureBox";
            this.mLogoPictureBox.Size = new System.Drawing.Size(250, 250);
            this.mLogoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.mLogoPictureBox.TabIndex = 12;
            this.mLogoPictureBox.TabStop = false;
            // 
            // mTimer
            // 
            this.mTimer.Enabled = true;
            this.mTimer.Interval = 50;
            this.mTimer.Tick += new System.EventHandler(this.OnTimerTick);
            // 
            // mLeftPanel
            // 
            this.mLeftPanel.AutoSize = true;
            this.mLeftPanel.BackColor = System.Drawing.Color.White;
            this.mLeftPanel.Controls.Add(this.mLogoPictureBox);
            this.mLeftPanel.Dock = System.Windows.Forms.DockStyle.Left;
            this.mLeftPanel.Location = new System.Drawing.Point(0, 0);
            this.mLeftPanel.Margin = new System.Windows.Forms.Padding(0);
            this.mLeftPanel.MinimumSize = new System.Drawing.Size(110, 0);
            this.mLeftPanel.Name = "mLeftPanel";
            this.mLeftPanel.Size = new System.Drawing.Size(264, 292);
            this.mLeftPanel.TabIndex = 17;
            // 
            // AboutBox
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.BackColor = System.Drawing.Color.Black;
            this.ClientSize = new System.Drawing.Size(534, 292);
            this.Controls.Add(this.mTableLayoutPanel);
            this.Controls.Add(this.mLeftPanel);
            this.DoubleBuffered = true;
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AboutBox";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "About - AE2R Config";
            this.mTableLayoutPanel.ResumeLayout(false);
            this.mTableLayoutPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mLogoPictureBox)).EndInit();
            this.mLeftPanel.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
