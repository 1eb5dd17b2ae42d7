namespace P30DModEditor.Utils
{
    public class dlgProgressBar_ALT01 : System.Windows.Forms.Form
    {
        private System.Windows.Forms.Form m_frmParent;
        private int m_maxValue;

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.ProgressBar ctrlPprogressBar;
        private System.Windows.Forms.Label lblValue;

        public dlgProgressBar_ALT01()
        {
            InitializeComponent();
        }

        public dlgProgressBar_ALT01(int _Max, System.Windows.Forms.Form _f)
        {
            InitializeComponent();

            ctrlPprogressBar.Maximum = 100;
            ctrlPprogressBar.Step = 1;

            m_maxValue = _Max;

            m_frmParent = _f;
            Show(m_frmParent);

            ctrlPprogressBar.Value = 0;
            ctrlPprogressBar.Show();
            ctrlPprogressBar.Update();
            Text = "";
            lblValue.Text = "";
        }

        public void setProgress(int _NewValue)
        {
            int newPercentage = (int)(((double)_NewValue / (double)m_maxValue) * 100);

            ctrlPprogressBar.Value = newPercentage;
            ctrlPprogressBar.Update();
            ctrlPprogressBar.Refresh();

            lblValue.Text = newPercentage.ToString() + "%";
        }

        private void ctrlPprogressBar_Click(object sender, System.EventArgs e)
        {
        }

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
            this.ctrlPprogressBar = new System.Windows.Forms.ProgressBar();
            this.lblValue = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // ctrlPprogressBar
            // 
            this.ctrlPprogressBar.Location = new System.Drawing.Point(12, 12);
            this.ctrlPprogressBar.Name = "ctrlPprogressBar";
            this.ctrlPprogressBar.Size = new System.Drawing.Size(260, 27);
            this.ctrlPprogressBar.TabIndex = 0;
            this.ctrlPprogressBar.Click += new System.EventHandler(this.ctrlPprogressBar_Click);
            // 
            // lblValue
            // 
            this.lblValue.AutoSize = true;
            this.lblValue.BackColor = System.Drawing.SystemColors.Control;
            this.lblValue.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblValue.Location = new System.Drawing.Point(115, 18);
            this.lblValue.Name = "lblValue";
            this.lblValue.Size = new System.Drawing.Size(34, 17);
            this.lblValue.TabIndex = 1;
            this.lblValue.Text = "100%";
            this.lblValue.UseCompatibleTextRendering = true;
            // 
            // dlgProgressBar_ALT01
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(284, 82);
            this.Controls.Add(this.lblValue);
            this.Controls.Add(this.ctrlPprogressBar);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "dlgProgressBar_ALT01";
            this.Text = "ProgressBar";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
