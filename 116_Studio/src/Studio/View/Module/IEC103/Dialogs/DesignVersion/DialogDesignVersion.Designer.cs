namespace Studio.View.Module.IEC103.Dialogs.DesignVersion
{
    partial class DialogDesignVersion
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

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

        private void InitializeComponent()
        {
            this.flowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            this.mButtonUpdate = new System.Windows.Forms.Button();
            this.mButtonLogFile = new System.Windows.Forms.Button();
            this.mButtonDefinition = new System.Windows.Forms.Button();
            this.listViewModuleEntries = new System.Windows.Forms.ListView();
            this.columnHeaderDescription = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderComponentsFitted = new System.Windows.Forms.ColumnHeader();
            this.mButtonClose = new System.Windows.Forms.Button();
            this.flowLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // flowLayoutPanel1
            // 
            this.flowLayoutPanel1.BackColor = System.Drawing.SystemColors.Control;
            this.flowLayoutPanel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.flowLayoutPanel1.Controls.Add(this.mButtonUpdate);
            this.flowLayoutPanel1.Controls.Add(this.mButtonLogFile);
            this.flowLayoutPanel1.Controls.Add(this.mButtonDefinition);
            this.flowLayoutPanel1.Location = new System.Drawing.Point(-1, 535);
            this.flowLayoutPanel1.Margin = new System.Windows.Forms.Padding(0);
            this.flowLayoutPanel1.Name = "flowLayoutPanel1";
            this.flowLayoutPanel1.Padding = new System.Windows.Forms.Padding(5, 5, 0, 0);
            this.flowLayoutPanel1.Size = new System.Drawing.Size(550, 45);
            this.flowLayoutPanel1.TabIndex = 8;
            // 
            // mButtonUpdate
            // 
            this.mButtonUpdate.AutoSize = true;
            this.mButtonUpdate.Location = new System.Drawing.Point(8, 8);
            this.mButtonUpdate.Name = "mButtonUpdate";
            this.mButtonUpdate.Size = new System.Drawing.Size(75, 23);
            this.mButtonUpdate.TabIndex = 0;
            this.mButtonUpdate.Text = "Update...";
            this.mButtonUpdate.UseVisualStyleBackColor = true;
            this.mButtonUpdate.Click += new System.EventHandler(this.OnUpdate);
            // 
            // mButtonLogFile
            // 
            this.mButtonLogFile.AutoSize = true;
            this.mButtonLogFile.Location = new System.Drawing.Point(89, 8);
            this.mButtonLogFile.Name = "mButtonLogFile";
            this.mButtonLogFile.Size = new System.Drawing.Size(75, 23);
            this.mButtonLogFile.TabIndex = 1;
            this.mButtonLogFile.Text = "Log File...";
            this.mButtonLogFile.UseVisualStyleBackColor = true;
            this.mButtonLogFile.Click += new System.EventHandler(this.OnLogFile);
            // 
            // mButtonDefinition
            // 
            this.mButtonDefinition.AutoSize = true;
            this.mButtonDefinition.Location = new System.Drawing.Point(170, 8);
            this.mButtonDefinition.Name = "mButtonDefinition";
            this.mButtonDefinition.Size = new System.Drawing.Size(75, 23);
            this.mButtonDefinition.TabIndex = 2;
            this.mButtonDefinition.Text = "Definition...";
            this.mButtonDefinition.UseVisualStyleBackColor = true;
            this.mButtonDefinition.Click += new System.EventHandler(this.OnDefinition);
            // 
            // listViewModuleEntries
            // 
            this.listViewModuleEntries.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeaderDescription,
            this.columnHeaderComponentsFitted});
            this.listViewModuleEntries.FullRowSelect = true;
            this.listViewModuleEntries.GridLines = true;
            this.listViewModuleEntries.Location = new System.Drawing.Point(12, 12);
            this.listViewModuleEntries.MultiSelect = false;
            this.listViewModuleEntries.Name = "listViewModuleEntries";
            this.listViewModuleEntries.Size = new System.Drawing.Size(520, 510);
            this.listViewModuleEntries.TabIndex = 9;
            this.listViewModuleEntries.UseCompatibleStateImageBehavior = false;
            this.listViewModuleEntries.View = System.Windows.Forms.View.Details;
            this.listViewModuleEntries.DoubleClick += new System.EventHandler(this.OnDoubleClickListView);
            // 
            // columnHeaderDescription
            // 
            this.columnHeaderDescription.Text = "Description";
            this.columnHeaderDescription.Width = 200;
            // 
            // columnHeaderComponentsFitted
            // 
            this.columnHeaderComponentsFitted.Text = "Components Fitted";
            this.columnHeaderComponentsFitted.Width = 316;
            // 
            // mButtonClose
            // 
            this.mButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.mButtonClose.Location = new System.Drawing.Point(457, 544);
            this.mButtonClose.Name = "mButtonClose";
            this.mButtonClose.Size = new System.Drawing.Size(75, 23);
            this.mButtonClose.TabIndex = 3;
            this.mButtonClose.Text = "Close";
            this.mButtonClose.UseVisualStyleBackColor = true;
            this.mButtonClose.Click += new System.EventHandler(this.OnCloseButtonClick);
            // 
            // DialogDesignVersion
            // 
            this.AcceptButton = this.mButtonClose;
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.CancelButton = this.mButtonClose;
            this.ClientSize = new System.Drawing.Size(544, 572);
            this.Controls.Add(this.mButtonClose);
            this.Controls.Add(this.listViewModuleEntries);
            this.Controls.Add(this.flowLayoutPanel1);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DialogDesignVersion";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Design Version";
            this.Load += new System.EventHandler(this.OnLoad);
            this.flowLayoutPanel1.ResumeLayout(false);
            this.flowLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel1;
        private System.Windows.Forms.Button mButtonUpdate;
        private System.Windows.Forms.Button mButtonLogFile;
        private System.Windows.Forms.Button mButtonDefinition;
        private System.Windows.Forms.ListView listViewModuleEntries;
        private System.Windows.Forms.ColumnHeader columnHeaderDescription;
        private System.Windows.Forms.ColumnHeader columnHeaderComponentsFitted;
        private System.Windows.Forms.Button mButtonClose;
    }
}
