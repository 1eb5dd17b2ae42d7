namespace Studio.Tools.CCT
{
    partial class MainForm
    {
        private System.ComponentModel.IContainer components = null;
        private WinFormsUI.Docking.DockPanel mDockPanel;

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.mDockPanel = new WinFormsUI.Docking.DockPanel();
            this.SuspendLayout();
            // 
            // mDockPanel
            // 
            this.mDockPanel.ActiveAutoHideContent = null;
            this.mDockPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mDockPanel.DockLeftPortion = 0.45;
            this.mDockPanel.DocumentStyle = WinFormsUI.Docking.DocumentStyle.DockingWindow;
            this.mDockPanel.Font = new System.Drawing.Font("Tahoma", 11F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World);
            this.mDockPanel.Location = new System.Drawing.Point(0, 0);
            this.mDockPanel.Name = "mDockPanel";
            this.mDockPanel.Size = new System.Drawing.Size(932, 626);
            this.mDockPanel.TabIndex = 0;
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(932, 626);
            this.Controls.Add(this.mDockPanel);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "MainForm";
            this.Text = "MainForm";
            this.ResumeLayout(false);
        }
    }
}
