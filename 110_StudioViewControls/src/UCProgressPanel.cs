/*
 * Shows a status label above a progress bar with a cancel option, and passes the bar's Maximum,
 * Value, Style, PerformStep and Cancel through to it. The label text can be set from any thread:
 * the setter stores it under a lock, then runs UpdateLabelText on the UI thread, which copies it
 * into the label and repaints straight away.
 */
using System.Windows.Forms;
using Studio.View.Controls;
using System;

namespace Studio.View.Controls
{
    public class UCProgressPanel : UserControl
    {
        
        string mLabelText;
        /// <summary>
        /// Guards mLabelText between the setter, which may run on a worker thread, and
        /// UpdateLabelText on the UI thread.
        /// </summary>
        readonly object classLock = typeof(UCProgressPanel);

        public UCProgressPanel()
        {
            InitializeComponent();
        }

        public string Label
        {
            get
            {
                // Reads the label control directly, not mLabelText.
                return mLabel.Text;
            }
            set
            {
                lock (this.classLock)
                {
                    mLabelText = value;
                }
                if (this.InvokeRequired)
                {
                    // Invoke blocks the calling thread until the UI thread has applied the text.
                    this.Invoke(new MethodInvoker(delegate { UpdateLabelText(); }));
                }
                else
                {
                    UpdateLabelText();
                }
            }
        }

        /// <summary>
        /// Handlers attach to the inner progress control, so removing one here removes it there.
        /// </summary>
        public event EventHandler Cancel
        {
            add
            {
                mProgressBar.Cancel += value;
            }
            remove
            {
                mProgressBar.Cancel -= value; ;
            }
        }

        public int Maximum
        {
            get
            {
                return mProgressBar.Maximum;
            }
            set
            {
                mProgressBar.Maximum = value;
            }
        }

        public int Value
        {
            get
            {
                return mProgressBar.Value;
            }

            set
            {
                mProgressBar.Value = value;
            }
        }

        public void PerformStep()
        {
            mProgressBar.PerformStep();
        }

        /// <summary>
        /// Sets the text before showing the panel and brings it to the front, so it is not hidden
        /// behind sibling controls.
        /// </summary>
        public void Show(string label)
        {
            this.Label = label;
            this.Show();
            this.BringToFront();
        }

        public ProgressBarStyle Style
        {
            get
            {
                return mProgressBar.Style;
            }
            set
            {
                mProgressBar.Style = value;
            }
        }

        private void UpdateLabelText()
        {
            lock (this.classLock)
            {
                mLabel.Text = mLabelText;
            }
            // Forces a synchronous repaint so the new text appears even while the UI thread is
            // busy with long work.
            this.Update();
        }

        #region IDisposable Members

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Designer

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.TableLayoutPanel progressPanel;
        private UCProgressWithCancel mProgressBar;
        private System.Windows.Forms.Label mLabel;

        private void InitializeComponent()
        {
            this.progressPanel = new System.Windows.Forms.TableLayoutPanel();
            this.mLabel = new System.Windows.Forms.Label();
            this.mProgressBar = new UCProgressWithCancel();
            this.progressPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // progressPanel
            // 
            this.progressPanel.BackColor = System.Drawing.Color.Transparent;
            this.progressPanel.ColumnCount = 1;
            this.progressPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.progressPanel.Controls.Add(this.mLabel, 0, 1);
            this.progressPanel.Controls.Add(this.mProgressBar, 0, 0);
            this.progressPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.progressPanel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.progressPanel.Location = new System.Drawing.Point(0, 0);
            this.progressPanel.Name = "progressPanel";
            this.progressPanel.RowCount = 2;
            this.progressPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.progressPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.progressPanel.Size = new System.Drawing.Size(307, 216);
            this.progressPanel.TabIndex = 3;
            // 
            // mLabel
            // 
            this.mLabel.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.mLabel.AutoSize = true;
            this.mLabel.Location = new System.Drawing.Point(129, 111);
            this.mLabel.Margin = new System.Windows.Forms.Padding(3);
            this.mLabel.Name = "mLabel";
            this.mLabel.Size = new System.Drawing.Size(49, 13);
            this.mLabel.TabIndex = 2;
            this.mLabel.Text = "Loading";
            // 
            // mProgressBar
            // 
            this.mProgressBar.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.mProgressBar.Dock = System.Windows.Forms.DockStyle.None;
            this.mProgressBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.mProgressBar.Location = new System.Drawing.Point(87, 79);
            this.mProgressBar.Maximum = 100;
            this.mProgressBar.Name = "mProgressBar";
            this.mProgressBar.Padding = new System.Windows.Forms.Padding(3);
            this.mProgressBar.Size = new System.Drawing.Size(133, 29);
            this.mProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
            this.mProgressBar.TabIndex = 1;
            this.mProgressBar.Value = 0;
            // 
            // UCProgressPanel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.progressPanel);
            this.Name = "UCProgressPanel";
            this.Size = new System.Drawing.Size(307, 216);
            this.progressPanel.ResumeLayout(false);
            this.progressPanel.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
