using System;
using System.Drawing;
using System.Windows.Forms;
using FennoZa.S1.Studio.DiagnosticTool.Base;
using FennoZa.S1.Studio.DiagnosticTool.Diagnostics;
using FennoZa.S1.Studio.DiagnosticTool.Information;

namespace FennoZa.S1.Studio.DiagnosticTool
{
    /// <summary>
    /// Main page: opens the list of the problems found (to repair them) or the inquiry that
    /// collects the report for the support.
    /// </summary>
    public class MainForm : Form
    {
        private Button mIssuesButton;
        private Button mInquiryButton;
        private Button mCloseButton;

        public MainForm()
        {
            InitializeComponent();
            this.Text = String.Format("{0} V{1}", VersionInfo.AssemblyProduct, VersionInfo.AssemblyVersionShort);
        }

        private void OnIssuesButtonClick(object sender, EventArgs e)
        {
            using (IssueListForm issueListForm = new IssueListForm(new IssueFixWorker()))
            {
                issueListForm.ShowDialog(this);
            }
        }

        private void OnInquiryButtonClick(object sender, EventArgs e)
        {
            using (InquiryForm inquiryForm = new InquiryForm())
            {
                inquiryForm.ShowDialog(this);
            }
        }

        private void OnCloseButtonClick(object sender, EventArgs e)
        {
            Close();
        }

        private void InitializeComponent()
        {
            this.mIssuesButton = new Button();
            this.mInquiryButton = new Button();
            this.mCloseButton = new Button();
            this.SuspendLayout();
            // 
            // mIssuesButton
            // 
            this.mIssuesButton.Location = new Point(12, 12);
            this.mIssuesButton.Name = "mIssuesButton";
            this.mIssuesButton.Size = new Size(260, 30);
            this.mIssuesButton.TabIndex = 0;
            this.mIssuesButton.Text = "Find and repair problems";
            this.mIssuesButton.Click += new EventHandler(this.OnIssuesButtonClick);
            // 
            // mInquiryButton
            // 
            this.mInquiryButton.Location = new Point(12, 48);
            this.mInquiryButton.Name = "mInquiryButton";
            this.mInquiryButton.Size = new Size(260, 30);
            this.mInquiryButton.TabIndex = 1;
            this.mInquiryButton.Text = "Collect information for the support";
            this.mInquiryButton.Click += new EventHandler(this.OnInquiryButtonClick);
            // 
            // mCloseButton
            // 
            this.mCloseButton.Location = new Point(197, 90);
            this.mCloseButton.Name = "mCloseButton";
            this.mCloseButton.Size = new Size(75, 25);
            this.mCloseButton.TabIndex = 2;
            this.mCloseButton.Text = "&Close";
            this.mCloseButton.Click += new EventHandler(this.OnCloseButtonClick);
            // 
            // MainForm
            // 
            this.ClientSize = new Size(284, 127);
            this.Controls.Add(this.mIssuesButton);
            this.Controls.Add(this.mInquiryButton);
            this.Controls.Add(this.mCloseButton);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.Name = "MainForm";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.ResumeLayout(false);
        }
    }
}
