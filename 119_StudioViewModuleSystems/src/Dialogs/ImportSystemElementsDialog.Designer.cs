namespace Studio.View.Module.Systems.Dialogs
{
    partial class ImportSystemElementsDialog
    {
        private System.ComponentModel.IContainer components = null;
        #region Windows Form Designer generated code

        private System.Windows.Forms.Label mSubTitleLabel;
        private System.Windows.Forms.Label mDestinationPathLabel;
        private System.Windows.Forms.Label mLabelSeparator;
        private System.Windows.Forms.TableLayoutPanel mDescriptionTableLayoutPanel;

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.mSubTitleLabel = new System.Windows.Forms.Label();
            this.mDestinationPathLabel = new System.Windows.Forms.Label();
            this.mLabelSeparator = new System.Windows.Forms.Label();
            this.mDescriptionTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.mSubTitlePanel.SuspendLayout();
            this.mDescriptionTableLayoutPanel.SuspendLayout();
            // 
            // mSubTitleLabel
            // 
            this.mSubTitleLabel.Font = new System.Drawing.Font("Tahoma", 9F);
            this.mSubTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mSubTitleLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mSubTitleLabel.AutoSize = true;
            this.mSubTitleLabel.Padding = new System.Windows.Forms.Padding(14, 14, 0, 0);

            // mDestinationPathLabel
            // 
            this.mDestinationPathLabel.Font = new System.Drawing.Font("Tahoma", 9F);
            this.mDestinationPathLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mDestinationPathLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mDestinationPathLabel.AutoSize = true;
            this.mDestinationPathLabel.Padding = new System.Windows.Forms.Padding(14, 0, 0, 0);

            // 
            // mLabelSeparator
            // 
            this.mLabelSeparator.BackColor = System.Drawing.Color.FromArgb(224, 224, 224);
            this.mLabelSeparator.Location = new System.Drawing.Point(0, 69);
            this.mLabelSeparator.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.mLabelSeparator.Name = "mLabelSeparator";
            this.mLabelSeparator.Size = new System.Drawing.Size(500, 1);
            //
            // mDescriptionTableLayoutPanel
            //
            this.mDescriptionTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mDescriptionTableLayoutPanel.AutoSize = true;
            this.mDescriptionTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize));
            this.mDescriptionTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize));
            this.mDescriptionTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));

            // 
            // Dialog
            // 

            this.components = new System.ComponentModel.Container();
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Text = "Export System";

            this.mDescriptionTableLayoutPanel.Controls.Add(this.mSubTitleLabel, 0, 0);
            this.mDescriptionTableLayoutPanel.Controls.Add(this.mDestinationPathLabel, 0, 1);

            this.mSubTitlePanel.Controls.Add(this.mLabelSeparator);
            this.mSubTitlePanel.Controls.Add(this.mDescriptionTableLayoutPanel);

            this.mDescriptionTableLayoutPanel.ResumeLayout();
            this.mSubTitlePanel.ResumeLayout();
        }
        #endregion

    }
}
