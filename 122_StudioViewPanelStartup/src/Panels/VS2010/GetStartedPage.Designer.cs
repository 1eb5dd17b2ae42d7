namespace Studio.View.Panel.Startup.Panels.VS2010
{
    partial class GetStartedPage
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GetStartedPage));
            this.mLabel1 = new System.Windows.Forms.Label();
            this.mLabel4 = new System.Windows.Forms.Label();
            this.mLabel2 = new System.Windows.Forms.Label();
            this.mTitleLabel = new System.Windows.Forms.Label();
            this.mLabel3 = new System.Windows.Forms.Label();
            this.mTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.mMoreInfoButton = new System.Windows.Forms.LinkLabel();
            this.mPictureBox = new System.Windows.Forms.PictureBox();
            this.mTableLayoutPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mPictureBox)).BeginInit();
            this.SuspendLayout();
            // 
            // mLabel1
            // 
            this.mLabel1.BackColor = System.Drawing.Color.Transparent;
            this.mLabel1.Location = new System.Drawing.Point(3, 7);
            this.mLabel1.Margin = new System.Windows.Forms.Padding(3, 7, 3, 0);
            this.mLabel1.Name = "mLabel1";
            this.mLabel1.Size = new System.Drawing.Size(541, 54);
            this.mLabel1.TabIndex = 4;
            this.mLabel1.Text = resources.GetString("mLabel1.Text");
            this.mLabel1.UseMnemonic = false;
            // 
            // mLabel4
            // 
            this.mLabel4.Location = new System.Drawing.Point(3, 152);
            this.mLabel4.Margin = new System.Windows.Forms.Padding(3, 7, 3, 14);
            this.mLabel4.Name = "mLabel4";
            this.mLabel4.Size = new System.Drawing.Size(532, 100);
            this.mLabel4.TabIndex = 5;
            this.mLabel4.Text = resources.GetString("mLabel4.Text");
            // 
            // mLabel2
            // 
            this.mLabel2.Location = new System.Drawing.Point(3, 68);
            this.mLabel2.Margin = new System.Windows.Forms.Padding(3, 7, 3, 14);
            this.mLabel2.Name = "mLabel2";
            this.mLabel2.Size = new System.Drawing.Size(558, 45);
            this.mLabel2.TabIndex = 6;
            this.mLabel2.Text = "Tortenor Studio caters both to users seeking basic functionality as well as advanced users requiring a broad range of options. ";
            // 
            // mTitleLabel
            // 
            this.mTitleLabel.AutoSize = true;
            this.mTitleLabel.BackColor = System.Drawing.Color.Transparent;
            this.mTitleLabel.Font = new System.Drawing.Font("Verdana", 15.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mTitleLabel.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(64)))));
            this.mTitleLabel.Location = new System.Drawing.Point(49, 10);
            this.mTitleLabel.Margin = new System.Windows.Forms.Padding(3, 16, 3, 7);
            this.mTitleLabel.Name = "mTitleLabel";
            this.mTitleLabel.Size = new System.Drawing.Size(453, 25);
            this.mTitleLabel.TabIndex = 2;
            this.mTitleLabel.Text = "Welcome to Tortenor Studio.";
            this.mTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mTitleLabel.UseMnemonic = false;
            // 
            // mLabel3
            // 
            this.mLabel3.AutoSize = true;
            this.mLabel3.Font = new System.Drawing.Font("Verdana", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLabel3.Location = new System.Drawing.Point(3, 127);
            this.mLabel3.Name = "mLabel3";
            this.mLabel3.Size = new System.Drawing.Size(135, 18);
            this.mLabel3.TabIndex = 8;
            this.mLabel3.Text = "Features include:";
            // 
            // mTableLayoutPanel
            // 
            this.mTableLayoutPanel.AutoSize = true;
            this.mTableLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.mTableLayoutPanel.ColumnCount = 1;
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mTableLayoutPanel.Controls.Add(this.mMoreInfoButton, 0, 4);
            this.mTableLayoutPanel.Controls.Add(this.mLabel4, 0, 3);
            this.mTableLayoutPanel.Controls.Add(this.mLabel3, 0, 2);
            this.mTableLayoutPanel.Controls.Add(this.mLabel2, 0, 1);
            this.mTableLayoutPanel.Controls.Add(this.mLabel1, 0, 0);
            this.mTableLayoutPanel.Location = new System.Drawing.Point(54, 45);
            this.mTableLayoutPanel.Name = "mTableLayoutPanel";
            this.mTableLayoutPanel.RowCount = 5;
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 61F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mTableLayoutPanel.Size = new System.Drawing.Size(564, 308);
            this.mTableLayoutPanel.TabIndex = 11;
            // 
            // mMoreInfoButton
            // 
            this.mMoreInfoButton.Cursor = System.Windows.Forms.Cursors.Hand;
            this.mMoreInfoButton.Image = global::Studio.View.Panel.Startup.Properties.Resources.PendingRequest24;
            this.mMoreInfoButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mMoreInfoButton.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline;
            this.mMoreInfoButton.Location = new System.Drawing.Point(3, 266);
            this.mMoreInfoButton.Name = "mMoreInfoButton";
            this.mMoreInfoButton.Padding = new System.Windows.Forms.Padding(28, 0, 0, 0);
            this.mMoreInfoButton.Size = new System.Drawing.Size(541, 42);
            this.mMoreInfoButton.TabIndex = 9;
            this.mMoreInfoButton.TabStop = true;
            this.mMoreInfoButton.Text = "Learn more...";
            this.mMoreInfoButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mMoreInfoButton.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.OnMoreInfoButtonClicked);
            // 
            // mPictureBox
            // 
            this.mPictureBox.Image = global::Studio.View.Panel.Startup.Properties.Resources.AllAnnotations_Info32;
            this.mPictureBox.Location = new System.Drawing.Point(7, 7);
            this.mPictureBox.Margin = new System.Windows.Forms.Padding(7);
            this.mPictureBox.Name = "mPictureBox";
            this.mPictureBox.Size = new System.Drawing.Size(32, 32);
            this.mPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.mPictureBox.TabIndex = 7;
            this.mPictureBox.TabStop = false;
            // 
            // GetStartedPage
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.Controls.Add(this.mTableLayoutPanel);
            this.Controls.Add(this.mTitleLabel);
            this.Controls.Add(this.mPictureBox);
            this.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.Name = "GetStartedPage";
            this.Size = new System.Drawing.Size(665, 402);
            this.mTableLayoutPanel.ResumeLayout(false);
            this.mTableLayoutPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mPictureBox)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.Label mTitleLabel;
        private System.Windows.Forms.Label mLabel1;
        private System.Windows.Forms.Label mLabel2;
        private System.Windows.Forms.Label mLabel4;
        private System.Windows.Forms.PictureBox mPictureBox;
        private System.Windows.Forms.Label mLabel3;
        private System.Windows.Forms.LinkLabel mMoreInfoButton;
        private System.Windows.Forms.TableLayoutPanel mTableLayoutPanel;
    }
}
