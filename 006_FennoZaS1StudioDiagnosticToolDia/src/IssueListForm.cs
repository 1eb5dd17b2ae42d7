/*
 * Shows the issues that report a problem and lets the user start a repair of them. The constructor
 * runs Detect on every issue held by the worker's issue manager and binds only those returning
 * true to the grid, whose columns read each issue's Name, Repair, Status and Message plus two
 * hidden status properties. The Repair button hides this form, switches the shared worker to
 * repair mode and runs it through a modal progress dialog. On success the report folder it
 * produced is zipped to a place the user picks and then deleted, and the form is shown again
 * whatever the outcome.
 */
using System;


using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using System.IO;

using FennoZa.S1.Studio.DiagnosticTool.Base;

using Melrovex.Diagnostics;
using System.Collections.Generic;
namespace  FennoZa.S1.Studio.DiagnosticTool.Diagnostics
{
	/// <summary>
	/// Summary description for Issue_List_Form.
	/// </summary>
	public class IssueListForm : System.Windows.Forms.Form
	{
        /// <summary>
        /// Shared with the progress dialog: the issue manager inside it supplies the rows, and its
        /// WorkType must be set before that dialog is constructed.
        /// </summary>
        private readonly IssueFixWorker mWorker;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Button mSelectAllButton;
        private System.Windows.Forms.Button mRepairButton;
        private System.Windows.Forms.DataGridView mIssueList;
        private System.Windows.Forms.Button mCloseButton;
        private System.Windows.Forms.Label mLabel;
        private System.Windows.Forms.TableLayoutPanel mLayoutPanel;
        /// <summary>
        /// Holds the detected issue objects themselves, so the grid reads and edits their
        /// properties directly through this source.
        /// </summary>
        private System.Windows.Forms.BindingSource bindingSource = new System.Windows.Forms.BindingSource();
        private System.Windows.Forms.DataGridViewTextBoxColumn problem;
        private System.Windows.Forms.DataGridViewCheckBoxColumn repair;
        private System.Windows.Forms.DataGridViewTextBoxColumn status;
        private System.Windows.Forms.DataGridViewTextBoxColumn details;
        private System.Windows.Forms.DataGridViewTextBoxColumn CheckStatus;
        private System.Windows.Forms.DataGridViewTextBoxColumn RepairStatus;

        public IssueListForm(IssueFixWorker mWork)
        {
            mWorker = mWork;
            InitializeComponent();
            Queue<IFixableIssue> queue = mWorker.IssuesManager.ListItems();

            foreach (IFixableIssue item in queue)
            {
                // Detect runs again here for each queued issue, so values it refreshes are current
                // when the rows are bound; an issue returning false gets no row.
                if (item.Detect())
                {
                    bindingSource.Add(item);
                }
            }
            mIssueList.DataSource = bindingSource;
        }

        /// <summary>
        /// Repair runs only if at least one listed issue needs repair. Otherwise the click
        /// does nothing and shows no message.
        /// </summary>
        private void OnRepairButtonClick(object sender, EventArgs e)
        {
            bool found = false;
            // Scans only the bound rows, not the whole queue, and keeps going after a match; the
            // repair itself later works on every queued issue whose Status is RepairNeed.
            foreach (var e1 in bindingSource.List)
            {
                if (((IIssue)e1).Status == IssueStatus.RepairNeed)
                {
                    found = true;
                }
            }

            if (!found)
                return;

            try
            {
                // Hidden while the modal progress dialog runs; the finally block shows it again
                // even when an exception escapes.
                this.Hide();
                // Must come before the dialog is constructed, because the dialog copies WorkType
                // in its constructor and uses that copy to decide whether a string result is
                // required.
                mWorker.WorkType = WorkType.Repair;
                using (ProgressDialogIssue progressDialog = new ProgressDialogIssue(mWorker, "Repairing problems"))
                {
                    progressDialog.Start(this);
                    if (progressDialog.OperationEndedSuccesfully)
                    {
                        // ReportFixPath is a folder path taken from the worker's result; it is
                        // zipped first and deleted right after, so the folder is removed even if
                        // the user cancels the save dialog.
                        SaveFileOnDisc(progressDialog.ReportFixPath);
                        RemoveReport(progressDialog.ReportFixPath);
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Error");
            }
            finally
            {
                Show();
                Refresh();
            }
        }

        private void RemoveReport(string path)
        {
            try
            {
                // Deletes the folder and everything under it; any failure, including a folder that
                // does not exist, is ignored.
                System.IO.Directory.Delete(path, true);
            }
            catch (Exception)
            {
                
            }

        }

        /// <summary>
        /// Asks for a target .zip file, compresses the given folder into it and reports the outcome
        /// in a message box; if the user cancels, nothing is written.
        /// </summary>
        private void SaveFileOnDisc(string pathToResultDirectory)
        {
            using (SaveFileDialog saveFileDialog = new SaveFileDialog())
            {
                saveFileDialog.DefaultExt = "zip";
                saveFileDialog.Filter = "ZIP file (*.zip)|*.zip";
                saveFileDialog.AddExtension = true;
                saveFileDialog.RestoreDirectory = true;
                saveFileDialog.Title = "Where do you want to save report after the repair?";
                // The suggested name carries the current time to the minute, so two saves within
                // the same minute propose the same name.
                saveFileDialog.FileName = string.Format("ReportFix_{0}.zip", DateTime.Now.ToString("yyyy.MM.dd.HH.mm"));
                saveFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                // No overwrite prompt is shown for an existing file; its read-only flag is cleared
                // below instead.
                saveFileDialog.OverwritePrompt = false;
                if (saveFileDialog.ShowDialog(this) == DialogResult.OK)
                {
                    try
                    {
                        // Clears the read-only flag of an existing target so it does not block the
                        // write; errors here are ignored and compression is still attempted.
                        FileInfo fileInfo = new FileInfo(saveFileDialog.FileName);
                        if ((fileInfo.Exists) && fileInfo.IsReadOnly)
                        {
                            fileInfo.IsReadOnly = false;
                        }
                    }
                    catch (Exception)
                    {

                    }
                    string messageAfterSave = string.Empty;
                    messageAfterSave = string.Format("File '{0}' saved", saveFileDialog.FileName);
                    try
                    {
                        // CompressFolder can report failure either by returning false or by
                        // throwing; both paths end in an error box instead of the saved message.
                        if (ArchiveUtilities.CompressFolder(pathToResultDirectory, saveFileDialog.FileName))
                        {
                            MessageBox.Show(this, messageAfterSave, "Information");
                        }
                        else
                        {
                            MessageBox.Show("An error occured during the compression process", "Error");
                        }
                    }
                    catch (Exception ex)
                    {
                        MessageBox.Show(ex.Message, "Error");
                    }
                }
            }
        }

        private void OnSelectAllButtonClick(object sender, EventArgs e)
        {
        }

        private void OnCloseButtonClick(object sender, EventArgs e)
        {
            Close();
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
        /// <summary>
        /// Designer layout: the grid fills the top and a three-column panel at the bottom holds the
        /// Select All, Repair and Back buttons. Each column's DataPropertyName names the issue
        /// property it shows, and CheckStatus and RepairStatus are bound but hidden.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(IssueListForm));
            this.mIssueList = new System.Windows.Forms.DataGridView();
            this.problem = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.repair = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.status = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.details = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.CheckStatus = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.RepairStatus = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mSelectAllButton = new System.Windows.Forms.Button();
            this.mRepairButton = new System.Windows.Forms.Button();
            this.mCloseButton = new System.Windows.Forms.Button();
            this.mLabel = new System.Windows.Forms.Label();
            this.mLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            ((System.ComponentModel.ISupportInitialize)(this.mIssueList)).BeginInit();
            this.mLayoutPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // mIssueList
            // 
            this.mIssueList.AllowUserToAddRows = false;
            this.mIssueList.AllowUserToDeleteRows = false;
            this.mIssueList.AllowUserToResizeRows = false;
            this.mIssueList.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.mIssueList.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells;
            this.mIssueList.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells;
            this.mIssueList.BackgroundColor = System.Drawing.SystemColors.Window;
            this.mIssueList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.mIssueList.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.problem,
            this.repair,
            this.status,
            this.details,
            this.CheckStatus,
            this.RepairStatus});
            this.mIssueList.GridColor = System.Drawing.SystemColors.ActiveBorder;
            this.mIssueList.Location = new System.Drawing.Point(4, 25);
            this.mIssueList.MultiSelect = false;
            this.mIssueList.Name = "mIssueList";
            this.mIssueList.RowHeadersVisible = false;
            this.mIssueList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.mIssueList.Size = new System.Drawing.Size(776, 465);
            this.mIssueList.TabIndex = 0;
            // 
            // problem
            // 
            this.problem.DataPropertyName = "Name";
            this.problem.HeaderText = "Problem";
            this.problem.Name = "problem";
            this.problem.ReadOnly = true;
            this.problem.Width = 70;
            // 
            // repair
            // 
            this.repair.DataPropertyName = "Repair";
            this.repair.HeaderText = "Repair";
            this.repair.Name = "repair";
            this.repair.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.repair.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.repair.Width = 63;
            // 
            // status
            // 
            this.status.DataPropertyName = "Status";
            this.status.HeaderText = "Status";
            this.status.Name = "status";
            this.status.ReadOnly = true;
            this.status.Width = 63;
            // 
            // details
            // 
            this.details.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.details.DataPropertyName = "Message";
            this.details.HeaderText = "Details";
            this.details.MinimumWidth = 100;
            this.details.Name = "details";
            this.details.ReadOnly = true;
            // 
            // CheckStatus
            // 
            this.CheckStatus.DataPropertyName = "CheckStatus";
            this.CheckStatus.HeaderText = "CheckStatus";
            this.CheckStatus.Name = "CheckStatus";
            this.CheckStatus.Visible = false;
            this.CheckStatus.Width = 93;
            // 
            // RepairStatus
            // 
            this.RepairStatus.DataPropertyName = "RepairStatus";
            this.RepairStatus.HeaderText = "RepairStatus";
            this.RepairStatus.Name = "RepairStatus";
            this.RepairStatus.Visible = false;
            this.RepairStatus.Width = 93;
            // 
            // mSelectAllButton
            // 
            this.mSelectAllButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.mSelectAllButton.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.mSelectAllButton.Location = new System.Drawing.Point(413, 3);
            this.mSelectAllButton.Name = "mSelectAllButton";
            this.mSelectAllButton.Size = new System.Drawing.Size(116, 25);
            this.mSelectAllButton.TabIndex = 1;
            this.mSelectAllButton.Text = "Select All";
            this.mSelectAllButton.UseVisualStyleBackColor = true;
            this.mSelectAllButton.Click += new System.EventHandler(this.OnSelectAllButtonClick);
            // 
            // mRepairButton
            // 
            this.mRepairButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.mRepairButton.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.mRepairButton.Location = new System.Drawing.Point(551, 3);
            this.mRepairButton.Name = "mRepairButton";
            this.mRepairButton.Size = new System.Drawing.Size(75, 25);
            this.mRepairButton.TabIndex = 2;
            this.mRepairButton.Text = "Repair";
            this.mRepairButton.UseVisualStyleBackColor = true;
            this.mRepairButton.Click += new System.EventHandler(this.OnRepairButtonClick);
            // 
            // mCloseButton
            // 
            this.mCloseButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.mCloseButton.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.mCloseButton.Location = new System.Drawing.Point(646, 3);
            this.mCloseButton.Name = "mCloseButton";
            this.mCloseButton.Size = new System.Drawing.Size(135, 25);
            this.mCloseButton.TabIndex = 4;
            this.mCloseButton.Text = "Back to Main Page";
            this.mCloseButton.UseVisualStyleBackColor = true;
            this.mCloseButton.Click += new System.EventHandler(this.OnCloseButtonClick);
            // 
            // mLabel
            // 
            this.mLabel.AutoSize = true;
            this.mLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLabel.Location = new System.Drawing.Point(1, 6);
            this.mLabel.Name = "mLabel";
            this.mLabel.Size = new System.Drawing.Size(125, 13);
            this.mLabel.TabIndex = 5;
            this.mLabel.Text = "Diagnosed problems:";
            // 
            // mLayoutPanel
            // 
            this.mLayoutPanel.ColumnCount = 3;
            this.mLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 84.49111F));
            this.mLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.50889F));
            this.mLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 154F));
            this.mLayoutPanel.Controls.Add(this.mSelectAllButton, 0, 0);
            this.mLayoutPanel.Controls.Add(this.mRepairButton, 1, 0);
            this.mLayoutPanel.Controls.Add(this.mCloseButton, 2, 0);
            this.mLayoutPanel.Location = new System.Drawing.Point(0, 493);
            this.mLayoutPanel.Name = "mLayoutPanel";
            this.mLayoutPanel.RowCount = 1;
            this.mLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31F));
            this.mLayoutPanel.Size = new System.Drawing.Size(784, 31);
            this.mLayoutPanel.TabIndex = 6;
            // 
            // IssueListForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(784, 528);
            this.Controls.Add(this.mLayoutPanel);
            this.Controls.Add(this.mLabel);
            this.Controls.Add(this.mIssueList);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(790, 556);
            this.Name = "IssueListForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Tortenor Studio Diagnostic Tool";
            ((System.ComponentModel.ISupportInitialize)(this.mIssueList)).EndInit();
            this.mLayoutPanel.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
       
	}
}
