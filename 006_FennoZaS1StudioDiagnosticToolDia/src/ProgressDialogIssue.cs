/*
 * Modal progress window that drives an IssueFixWorker, which is a BackgroundWorker. Start launches
 * the worker and then blocks in ShowDialog. The worker's progress events move the bar, and its
 * completion event records whether the run succeeded and, for a repair, the report folder path,
 * then closes the dialog so ShowDialog returns. Callers read OperationEndedSuccesfully and
 * ReportFixPath only after Start returns.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace FennoZa.S1.Studio.DiagnosticTool.Diagnostics
{
    /// <summary>
    /// Summary description for Progress_Dialog.
    /// </summary>
    public class ProgressDialogIssue : System.Windows.Forms.Form
    {
        private readonly BackgroundWorker mWorker;
        private string mMessage;
        private WorkType mWorkType;
        private bool mOperationEndedSuccesfully;
        private string mReportFixPath;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.ProgressBar mProgressBar;
        private System.Windows.Forms.Label mStatusLabel;

        public ProgressDialogIssue()
        {
            InitializeComponent();
        }

        public bool OperationEndedSuccesfully { get { return mOperationEndedSuccesfully; } }
        public string ReportFixPath { get { return mReportFixPath; } }

        public ProgressDialogIssue(IssueFixWorker worker, string messege)
        {
            mMessage = messege;
            mWorker = worker;
            // WorkType is copied here, so changing it on the worker later does not alter how the
            // result is judged.
            mWorkType = worker.WorkType;
            mWorker.ProgressChanged += new ProgressChangedEventHandler(OnProgressChanged);
            mWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(OnRunWorkerCompleted);
            InitializeComponent();

        }

        public void Start(Form parent)
        {
            this.Cursor = Cursors.WaitCursor;
            mStatusLabel.Text = mMessage;
            // Started before ShowDialog: the completion event is delivered through the UI thread's
            // message loop, which ShowDialog runs, so its Close ends the modal loop.
            mWorker.RunWorkerAsync();
            ShowDialog(parent);
        }
        private void OnRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            this.Cursor = Cursors.Default;

            // An error or a cancellation counts as failure, whatever the work type.
            if (e.Error != null || e.Cancelled == true)
            {
                mOperationEndedSuccesfully = false;
            }
            else if (mWorkType == WorkType.Repair)
            {
                // A repair succeeds only when the worker's result is a string, which is taken as
                // the report folder path; other work types succeed without a result.
                if (e.Result != null && e.Result is string)
                {
                    mOperationEndedSuccesfully = true;
                    mReportFixPath = e.Result as string;
                }
                else
                {
                    mOperationEndedSuccesfully = false;
                }
            }
            else
            {
                mOperationEndedSuccesfully = true;
            }

            this.Close();
        }
        private void OnProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // Scales a 0–100 percentage to the bar's range; with the default Maximum of 100 the
            // value equals the percentage, and with a Maximum of 200 a percentage of 40 gives 80.
            // A percentage above 100 would push Value past Maximum, which the ProgressBar rejects
            // with an exception.
            mProgressBar.Value = e.ProgressPercentage * mProgressBar.Maximum / 100;
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProgressDialogIssue));
            this.mProgressBar = new System.Windows.Forms.ProgressBar();
            this.mStatusLabel = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // mProgressBar
            // 
            this.mProgressBar.Location = new System.Drawing.Point(12, 38);
            this.mProgressBar.Name = "mProgressBar";
            this.mProgressBar.Size = new System.Drawing.Size(371, 23);
            this.mProgressBar.TabIndex = 0;
            // 
            // mStatusLabel
            // 
            this.mStatusLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.mStatusLabel.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Bold);
            this.mStatusLabel.Location = new System.Drawing.Point(12, 16);
            this.mStatusLabel.Name = "mStatusLabel";
            this.mStatusLabel.Size = new System.Drawing.Size(371, 18);
            this.mStatusLabel.TabIndex = 0;
            this.mStatusLabel.Text = "Please wait...";
            this.mStatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // PrograssDialogIssue
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(394, 107);
            this.ControlBox = false;
            this.Controls.Add(this.mStatusLabel);
            this.Controls.Add(this.mProgressBar);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "PrograssDialogIssue";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Tortenor Studio Diagnostic Tool";
            this.ResumeLayout(false);
        }
        #endregion
        
    }
}
