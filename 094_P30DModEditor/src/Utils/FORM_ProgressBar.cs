/*
 * Shows progress in a small tool window, in one of two modes. The constructor taking a maximum
 * stores the parent's bounds and centres itself on Load through Position. Callers then show it and
 * pass absolute counts to setProgress, which turns them into a 0–100 percentage. The parent-only
 * constructor switches to a marquee, places and shows itself at once, and hides the percentage
 * label.
 */
using System;
using System.Windows.Forms;

namespace P30DModEditor.Utils
{
    public class FORM_ProgressBar : Form
    {
        Position parentPosition;
        System.Windows.Forms.Form m_frmParent;
        private int m_maxValue;

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.ProgressBar ctrlPprogressBar;
        private System.Windows.Forms.Label lblValue;
        private System.Windows.Forms.Label lblNrItems;

        public FORM_ProgressBar()
        {
            InitializeComponent();
        }

        public FORM_ProgressBar(int _Max, Form _f)
        {
            InitializeComponent();

            ctrlPprogressBar.Maximum = 100;
            ctrlPprogressBar.Step = 1;

            m_maxValue = _Max;

            // The form is not shown here, so placement waits for the Load handler, which runs when
            // the caller first shows it.
            parentPosition = new Position(_f.Location.X, _f.Location.Y, _f.Width, _f.Height);
            
            ctrlPprogressBar.Value = 0;
            ctrlPprogressBar.Show();
            ctrlPprogressBar.Update();
            Text = "";
            lblValue.Text = "0%";
        }

        public FORM_ProgressBar(Form _f)
        {
            InitializeComponent();

            ctrlPprogressBar.MarqueeAnimationSpeed = 300;
            ctrlPprogressBar.Style = ProgressBarStyle.Marquee;
            m_frmParent = _f;
            StartPosition = FormStartPosition.Manual;

            System.Drawing.Point location = new System.Drawing.Point();

            if (m_frmParent != null)
            {
                // Puts this form's centre 175 pixels left of and 75 above the parent's centre.
                // Location applies only because StartPosition was set to Manual above.
                location.X = m_frmParent.Location.X + (m_frmParent.Width - 350) / 2 - this.Width / 2;
                location.Y = m_frmParent.Location.Y + (m_frmParent.Height - 150) / 2 - this.Height / 2;
                
                Location = location;
                Refresh();
            }
            
            Show();

            ctrlPprogressBar.Show();
            Text = "";
            lblValue.Hide();

        }

        public void AddToMaximum(int _Max)
        {
            // Raising the total mid-run makes later calls report a smaller share.
            m_maxValue += _Max;
        }

        public void setUsage(string strUsage)
        {
            Text = strUsage;
            Refresh();
        }

        public void setProgress(int _NewValue)
        {
            // Clamping keeps the percentage within the bar's Maximum of 100, since
            // ProgressBar.Value rejects values outside Minimum..Maximum.
            if (_NewValue < 0) 
            {
                _NewValue = 0;
            }
            
            if (_NewValue > m_maxValue)
            {
                _NewValue = m_maxValue;
            } 

            // Double division keeps the fraction: 100 of 250 gives 40, where integer division
            // would give 0.
            int newPercentage = (int)(((double)_NewValue / (double)m_maxValue) * 100);

            ctrlPprogressBar.Value = newPercentage;
            ctrlPprogressBar.Update();
            ctrlPprogressBar.Refresh();

            lblValue.Text = newPercentage.ToString() + "%";
            lblValue.Refresh();


            // The count label is written only for totals above 100; otherwise it keeps its
            // previous text.
            if (m_maxValue > 100)
            {
                lblNrItems.Text = _NewValue.ToString() + " / " + m_maxValue.ToString();
                lblNrItems.Refresh();
            }
        }

        private void FORM_ProgressBar_Load(object sender, EventArgs e)
        {
            // Null when the marquee constructor was used, because that one positions itself.
            if (parentPosition != null)
            {
                Location = parentPosition.GetMiddelOfParent(Width, Height);
            }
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
            this.lblNrItems = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // ctrlPprogressBar
            // 
            this.ctrlPprogressBar.Location = new System.Drawing.Point(12, 12);
            this.ctrlPprogressBar.Name = "ctrlPprogressBar";
            this.ctrlPprogressBar.Size = new System.Drawing.Size(259, 23);
            this.ctrlPprogressBar.TabIndex = 0;
            // 
            // lblValue
            // 
            this.lblValue.AutoSize = true;
            this.lblValue.BackColor = System.Drawing.SystemColors.Control;
            this.lblValue.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblValue.Location = new System.Drawing.Point(279, 17);
            this.lblValue.Name = "lblValue";
            this.lblValue.Size = new System.Drawing.Size(37, 13);
            this.lblValue.TabIndex = 1;
            this.lblValue.Text = "100%";
            // 
            // lblNrItems
            // 
            this.lblNrItems.BackColor = System.Drawing.SystemColors.Control;
            this.lblNrItems.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblNrItems.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.lblNrItems.Location = new System.Drawing.Point(202, 40);
            this.lblNrItems.Name = "lblNrItems";
            this.lblNrItems.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblNrItems.Size = new System.Drawing.Size(72, 21);
            this.lblNrItems.TabIndex = 2;
            this.lblNrItems.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // FORM_ProgressBar
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(326, 68);
            this.Controls.Add(this.lblNrItems);
            this.Controls.Add(this.lblValue);
            this.Controls.Add(this.ctrlPprogressBar);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "FORM_ProgressBar";
            this.Text = "ProgressBar";
            this.Load += new System.EventHandler(this.FORM_ProgressBar_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

    }
}
