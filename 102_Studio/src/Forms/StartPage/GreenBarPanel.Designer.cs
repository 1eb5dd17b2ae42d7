using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Studio.Forms.StartPage
{
    /// <summary>
    /// Green bar panel.
    /// </summary>
    partial class GreenBarPanel
    {
        #region Component Designer generated code


        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private IContainer components;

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

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.mTortenorStudioLabel = new System.Windows.Forms.Label();
            this.mTableLayoutPanelGreenBar = new System.Windows.Forms.TableLayoutPanel();
            this.mTableLayoutPanelGreenBar.SuspendLayout();
            this.SuspendLayout();
            // 
            // mTortenorStudioLabel
            // 
            this.mTortenorStudioLabel.AutoSize = true;
            this.mTortenorStudioLabel.Dock = System.Windows.Forms.DockStyle.Right;
            this.mTortenorStudioLabel.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mTortenorStudioLabel.ForeColor = System.Drawing.Color.White;
            this.mTortenorStudioLabel.Location = new System.Drawing.Point(197, 66);
            this.mTortenorStudioLabel.Margin = new System.Windows.Forms.Padding(0, 0, 5, 0);
            this.mTortenorStudioLabel.Name = "mTortenorStudioLabel";
            this.mTortenorStudioLabel.Size = new System.Drawing.Size(125, 19);
            this.mTortenorStudioLabel.TabIndex = 0;
            this.mTortenorStudioLabel.Text = "Tortenor Studio";
            this.mTortenorStudioLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // mTableLayoutPanelGreenBar
            // 
            this.mTableLayoutPanelGreenBar.AutoSize = true;
            this.mTableLayoutPanelGreenBar.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(171)))), ((int)(((byte)(40)))));
            this.mTableLayoutPanelGreenBar.ColumnCount = 3;
            this.mTableLayoutPanelGreenBar.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mTableLayoutPanelGreenBar.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mTableLayoutPanelGreenBar.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mTableLayoutPanelGreenBar.Controls.Add(this.mTortenorStudioLabel, 2, 1);
            this.mTableLayoutPanelGreenBar.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mTableLayoutPanelGreenBar.Location = new System.Drawing.Point(0, 0);
            this.mTableLayoutPanelGreenBar.Margin = new System.Windows.Forms.Padding(4);
            this.mTableLayoutPanelGreenBar.Name = "mTableLayoutPanelGreenBar";
            this.mTableLayoutPanelGreenBar.RowCount = 3;
            this.mTableLayoutPanelGreenBar.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.mTableLayoutPanelGreenBar.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanelGreenBar.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.mTableLayoutPanelGreenBar.Size = new System.Drawing.Size(327, 151);
            this.mTableLayoutPanelGreenBar.TabIndex = 1;
            // 
            // GreenBarPanel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 19F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.Controls.Add(this.mTableLayoutPanelGreenBar);
            this.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.Margin = new System.Windows.Forms.Padding(0);
            this.Name = "GreenBarPanel";
            this.Size = new System.Drawing.Size(327, 151);
            this.mTableLayoutPanelGreenBar.ResumeLayout(false);
            this.mTableLayoutPanelGreenBar.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label mTortenorStudioLabel;
        private System.Windows.Forms.TableLayoutPanel mTableLayoutPanelGreenBar;
    }
}
