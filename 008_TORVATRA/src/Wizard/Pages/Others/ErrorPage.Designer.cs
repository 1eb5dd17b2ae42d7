using System.Windows.Forms;
namespace TORVATRA.Wizard.Pages.Others
{
    partial class ErrorPage
    {
       
        private System.ComponentModel.IContainer components = null;

        #region Windows Form Designer generated code

        /// <summary>
        /// This method is required for Windows Forms designer support.
        /// Do not change the method contents inside the source code editor. The Forms designer might
        /// not be able to load this method if it was changed manually.
        /// </summary>
        private void InitializeComponent()
        {
            this.tableLayoutPanel1 = new TableLayoutPanel();
            this.MainMessage = new Label();
            this.MissingElements = new Label();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 1;
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.tableLayoutPanel1.Controls.Add(this.MainMessage, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.MissingElements, 0, 1);
            this.tableLayoutPanel1.Dock = DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 100);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 3;
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 53.96825F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 46.03175F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 214F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(640, 375);
            this.tableLayoutPanel1.TabIndex = 1;
            // 
            // MainMessage
            // 
            this.MainMessage.AutoSize = true;
            this.MainMessage.Dock = DockStyle.Fill;
            this.MainMessage.Location = new System.Drawing.Point(3, 0);
            this.MainMessage.Name = "MainMessage";
            this.MainMessage.Size = new System.Drawing.Size(634, 86);
            this.MainMessage.TabIndex = 0;
            this.MainMessage.Text = "MainMessage";
            this.MainMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // MissingElements
            // 
            this.MissingElements.AutoSize = true;
            this.MissingElements.Dock = DockStyle.Fill;
            this.MissingElements.Location = new System.Drawing.Point(3, 86);
            this.MissingElements.Name = "MissingElements";
            this.MissingElements.Size = new System.Drawing.Size(634, 74);
            this.MissingElements.TabIndex = 1;
            this.MissingElements.Text = "MissingElements";
            this.MissingElements.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // ErrorPage
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "ErrorPage";
            this.Controls.SetChildIndex(this.tableLayoutPanel1, 0);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        private TableLayoutPanel tableLayoutPanel1;
        private Label MainMessage;
        private Label MissingElements;

        #endregion
    }
}
