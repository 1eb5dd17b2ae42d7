using SearchTextbox = gWatermarkTextBox.WatermarkTextbox;

namespace FPN_Editor.Controls
{
    partial class SearchPanel : System.Windows.Forms.UserControl
    {
        //UserControl overrides dispose to clean up the component list.
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }
        
        //Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;
        
        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.panel1 = new System.Windows.Forms.Panel();
            this.searchTextbox = new SearchTextbox();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            //panel1
            this.panel1.AutoSize = true;
            this.panel1.Controls.Add(this.searchTextbox);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(109, 26);
            this.panel1.TabIndex = 3;
            //searchTextbox
            this.searchTextbox.ClearWatermarkOnFocus = true;
            this.searchTextbox.Location = new System.Drawing.Point(3, 3);
            this.searchTextbox.Name = "searchTextbox";
            this.searchTextbox.Size = new System.Drawing.Size(103, 20);
            this.searchTextbox.TabIndex = 2;
            this.searchTextbox.TextChanged += new System.EventHandler(searchTextbox_TextChanged);
            this.searchTextbox.Watermark = "Filter";
            this.searchTextbox.WatermarkColor = System.Drawing.SystemColors.GrayText;
            this.searchTextbox.WatermarkStyle = System.Drawing.FontStyle.Regular;
            //SearchPanel
            this.AutoScaleDimensions = new System.Drawing.SizeF(6.0F, 13.0F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.Controls.Add(this.panel1);
            this.Name = "SearchPanel";
            this.Size = new System.Drawing.Size(109, 26);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        private SearchTextbox searchTextbox;
        private System.Windows.Forms.Panel panel1;
    }
}
