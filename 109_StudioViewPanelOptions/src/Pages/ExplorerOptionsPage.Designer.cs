namespace Studio.View.Panel.Options.Pages
{
    partial class ExplorerOptionsPage
    {
        private static readonly string[] OPTIONS_CATEGOTY = new string[] { "Application", "ExplorerPanel" };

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
            this.mCBExplorerItemShowPredecessor = new System.Windows.Forms.CheckBox();
            this.mCBExplorerItemShowACLevel = new System.Windows.Forms.CheckBox();
            this.mCBExplorerShowTreeViewLines = new System.Windows.Forms.CheckBox();
            this.mCBDisplayLongFilesNames = new System.Windows.Forms.CheckBox();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.nInfoLabel = new System.Windows.Forms.Label();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.mSeparator1 = new Studio.View.Controls.CCSeparator();
            this.mSeparator2 = new Studio.View.Controls.CCSeparator();
            this.mCBShowExplore = new System.Windows.Forms.CheckBox();
            this.mCBExportShortFilesNames = new System.Windows.Forms.CheckBox();
            this.mCBDisplayFilesExtensions = new System.Windows.Forms.CheckBox();
            this.tableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.SuspendLayout();
            // 
            // mCBExplorerItemShowPredecessor
            // 
            this.mCBExplorerItemShowPredecessor.AutoSize = true;
            this.mCBExplorerItemShowPredecessor.BackColor = System.Drawing.Color.Transparent;
            this.mCBExplorerItemShowPredecessor.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.mCBExplorerItemShowPredecessor.Location = new System.Drawing.Point(52, 81);
            this.mCBExplorerItemShowPredecessor.Name = "mCBExplorerItemShowPredecessor";
            this.mCBExplorerItemShowPredecessor.Size = new System.Drawing.Size(145, 17);
            this.mCBExplorerItemShowPredecessor.TabIndex = 2;
            this.mCBExplorerItemShowPredecessor.Text = "Show item predecessor";
            this.mCBExplorerItemShowPredecessor.UseVisualStyleBackColor = false;
            this.mCBExplorerItemShowPredecessor.CheckedChanged += new System.EventHandler(this.OnCheckedChanged);
            // 
            // mCBExplorerItemShowACLevel
            // 
            this.mCBExplorerItemShowACLevel.AutoSize = true;
            this.mCBExplorerItemShowACLevel.BackColor = System.Drawing.Color.Transparent;
            this.mCBExplorerItemShowACLevel.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.mCBExplorerItemShowACLevel.Location = new System.Drawing.Point(52, 127);
            this.mCBExplorerItemShowACLevel.Name = "mCBExplorerItemShowACLevel";
            this.mCBExplorerItemShowACLevel.Size = new System.Drawing.Size(184, 17);
            this.mCBExplorerItemShowACLevel.TabIndex = 3;
            this.mCBExplorerItemShowACLevel.Text = "Show AC level item description";
            this.mCBExplorerItemShowACLevel.UseVisualStyleBackColor = false;
            this.mCBExplorerItemShowACLevel.CheckedChanged += new System.EventHandler(this.OnCheckedChanged);
            // 
            // mCBExplorerShowTreeViewLines
            // 
            this.mCBExplorerShowTreeViewLines.AutoSize = true;
            this.mCBExplorerShowTreeViewLines.BackColor = System.Drawing.Color.Transparent;
            this.mCBExplorerShowTreeViewLines.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.mCBExplorerShowTreeViewLines.Location = new System.Drawing.Point(52, 104);
            this.mCBExplorerShowTreeViewLines.Name = "mCBExplorerShowTreeViewLines";
            this.mCBExplorerShowTreeViewLines.Size = new System.Drawing.Size(131, 17);
            this.mCBExplorerShowTreeViewLines.TabIndex = 4;
            this.mCBExplorerShowTreeViewLines.Text = "Show tree view lines";
            this.mCBExplorerShowTreeViewLines.UseVisualStyleBackColor = false;
            this.mCBExplorerShowTreeViewLines.CheckedChanged += new System.EventHandler(this.OnCheckedChanged);
            // 
            // mCBDisplayLongFilesNames
            // 
            this.mCBDisplayLongFilesNames.AutoSize = true;
            this.mCBDisplayLongFilesNames.BackColor = System.Drawing.Color.Transparent;
            this.mCBDisplayLongFilesNames.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.mCBDisplayLongFilesNames.Location = new System.Drawing.Point(52, 150);
            this.mCBDisplayLongFilesNames.Name = "mCBDisplayLongFilesNames";
            this.mCBDisplayLongFilesNames.Size = new System.Drawing.Size(182, 17);
            this.mCBDisplayLongFilesNames.TabIndex = 5;
            this.mCBDisplayLongFilesNames.Text = "Display files using long names";
            this.mCBDisplayLongFilesNames.UseVisualStyleBackColor = false;
            this.mCBDisplayLongFilesNames.CheckedChanged += new System.EventHandler(this.OnCheckedChanged);
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 2;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 46F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.Controls.Add(this.nInfoLabel, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.pictureBox1, 0, 0);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 1;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(304, 48);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // nInfoLabel
            // 
            this.nInfoLabel.BackColor = System.Drawing.Color.Transparent;
            this.nInfoLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.nInfoLabel.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.nInfoLabel.ForeColor = System.Drawing.Color.Gray;
            this.nInfoLabel.Location = new System.Drawing.Point(49, 0);
            this.nInfoLabel.Name = "nInfoLabel";
            this.nInfoLabel.Size = new System.Drawing.Size(252, 48);
            this.nInfoLabel.TabIndex = 0;
            this.nInfoLabel.Text = "Here, you can setup Explorer View.";
            this.nInfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.pictureBox1.Image = global::Studio.View.Panel.Options.Properties.Resources.IconInfo32;
            this.pictureBox1.Location = new System.Drawing.Point(7, 8);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(32, 32);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.pictureBox1.TabIndex = 10;
            this.pictureBox1.TabStop = false;
            // 
            // mSeparator1
            // 
            this.mSeparator1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.mSeparator1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mSeparator1.LineColor = System.Drawing.Color.LightGray;
            this.mSeparator1.LineThinness = 1F;
            this.mSeparator1.Location = new System.Drawing.Point(7, 46);
            this.mSeparator1.Name = "mSeparator1";
            this.mSeparator1.Size = new System.Drawing.Size(294, 29);
            this.mSeparator1.TabIndex = 1;
            this.mSeparator1.Text = "General";
            // 
            // mSeparator2
            // 
            this.mSeparator2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.mSeparator2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mSeparator2.LineColor = System.Drawing.Color.LightGray;
            this.mSeparator2.LineThinness = 1F;
            this.mSeparator2.Location = new System.Drawing.Point(7, 230);
            this.mSeparator2.Name = "mSeparator2";
            this.mSeparator2.Size = new System.Drawing.Size(294, 29);
            this.mSeparator2.TabIndex = 8;
            this.mSeparator2.Text = "Advanced";
            // 
            // mCBShowExplore
            // 
            this.mCBShowExplore.AutoSize = true;
            this.mCBShowExplore.BackColor = System.Drawing.Color.Transparent;
            this.mCBShowExplore.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.mCBShowExplore.Location = new System.Drawing.Point(52, 265);
            this.mCBShowExplore.Name = "mCBShowExplore";
            this.mCBShowExplore.Size = new System.Drawing.Size(187, 17);
            this.mCBShowExplore.TabIndex = 9;
            this.mCBShowExplore.Text = "Show \'Explore\' menu command";
            this.mCBShowExplore.UseVisualStyleBackColor = false;
            this.mCBShowExplore.CheckedChanged += new System.EventHandler(this.OnCheckedChanged);
            // 
            // mCBExportShortFilesNames
            // 
            this.mCBExportShortFilesNames.AutoSize = true;
            this.mCBExportShortFilesNames.BackColor = System.Drawing.Color.Transparent;
            this.mCBExportShortFilesNames.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mCBExportShortFilesNames.Location = new System.Drawing.Point(52, 196);
            this.mCBExportShortFilesNames.Name = "mCBExportShortFilesNames";
            this.mCBExportShortFilesNames.Size = new System.Drawing.Size(181, 17);
            this.mCBExportShortFilesNames.TabIndex = 7;
            this.mCBExportShortFilesNames.Text = "Export files using short names";
            this.mCBExportShortFilesNames.UseVisualStyleBackColor = false;
            this.mCBExportShortFilesNames.CheckedChanged += new System.EventHandler(this.OnCheckedChanged);
            // 
            // mCBDisplayFilesExtensions
            // 
            this.mCBDisplayFilesExtensions.AutoSize = true;
            this.mCBDisplayFilesExtensions.BackColor = System.Drawing.Color.Transparent;
            this.mCBDisplayFilesExtensions.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.mCBDisplayFilesExtensions.Location = new System.Drawing.Point(52, 173);
            this.mCBDisplayFilesExtensions.Name = "mCBDisplayFilesExtensions";
            this.mCBDisplayFilesExtensions.Size = new System.Drawing.Size(145, 17);
            this.mCBDisplayFilesExtensions.TabIndex = 6;
            this.mCBDisplayFilesExtensions.Text = "Display files extensions";
            this.mCBDisplayFilesExtensions.UseVisualStyleBackColor = false;
            this.mCBDisplayFilesExtensions.CheckedChanged += new System.EventHandler(this.OnCheckedChanged);
            // 
            // ExplorerOptionsPanel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.AutoScrollMinSize = new System.Drawing.Size(304, 230);
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.mCBDisplayFilesExtensions);
            this.Controls.Add(this.mCBExportShortFilesNames);
            this.Controls.Add(this.mCBShowExplore);
            this.Controls.Add(this.mSeparator2);
            this.Controls.Add(this.mSeparator1);
            this.Controls.Add(this.tableLayoutPanel1);
            this.Controls.Add(this.mCBDisplayLongFilesNames);
            this.Controls.Add(this.mCBExplorerShowTreeViewLines);
            this.Controls.Add(this.mCBExplorerItemShowACLevel);
            this.Controls.Add(this.mCBExplorerItemShowPredecessor);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.Name = "ExplorerOptionsPanel";
            this.Size = new System.Drawing.Size(304, 294);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.CheckBox mCBExplorerItemShowPredecessor;
        private System.Windows.Forms.CheckBox mCBExplorerItemShowACLevel;
        private System.Windows.Forms.CheckBox mCBExplorerShowTreeViewLines;
        private System.Windows.Forms.CheckBox mCBDisplayLongFilesNames;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.Label nInfoLabel;
        private System.Windows.Forms.PictureBox pictureBox1;
        private Controls.CCSeparator mSeparator1;
        private Controls.CCSeparator mSeparator2;
        private System.Windows.Forms.CheckBox mCBShowExplore;
        private System.Windows.Forms.CheckBox mCBExportShortFilesNames;
        private System.Windows.Forms.CheckBox mCBDisplayFilesExtensions;





    }
}
