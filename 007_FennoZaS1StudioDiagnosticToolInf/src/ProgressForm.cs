/*
 * Shows a modal progress dialog for a CollectWorker and lets the user act on its result. The
 * constructor subscribes to the worker's progress and completion events, and Start launches the
 * worker before blocking in ShowDialog. On completion the dialog switches to one of three end
 * states: success stores the result folder path and reveals View and Store, while error and cancel
 * only relabel the Close button. Closing cancels a still-running worker and deletes the result
 * folder, so a report must be stored before closing.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Security.Permissions;

using FennoZa.S1.Studio.DiagnosticTool.Base;

namespace FennoZa.S1.Studio.DiagnosticTool.Information
{
    public class ProgressForm : Form
    {
        internal ProgressForm(CollectWorker worker, string finalMessage)
        {
            mFinalMessage = finalMessage;
            mWorker = worker;
            mWorker.ProgressChanged += OnProgressChanged;
            mWorker.RunWorkerCompleted += OnWorkCompleted;

            InitializeComponent();
            this.Text = String.Format("{0} V{1}", VersionInfo.AssemblyProduct, VersionInfo.AssemblyVersionShort);
        }

        internal void Start(InquiryForm mainForm)
        {
            this.Cursor = Cursors.WaitCursor;

            mPictureBox.Image = Properties.Resources.ImageWorking;

            // The worker starts before ShowDialog because ShowDialog blocks until the dialog
            // closes; the worker's events are handled while the modal loop runs.
            mWorker.RunWorkerAsync();

            this.ShowDialog(mainForm);
        }

        private void OnWorkCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Error and Cancelled are checked before Result because
            // RunWorkerCompletedEventArgs.Result throws when either is set; a null or non-string
            // result counts as an error and shows no message box.
            if (e.Error != null)
                ErrorOccured(e.Error);
            else if (e.Cancelled)
                ProcessCanceled();
            else if (e.Result != null && e.Result is string)
                InformationsCollected(e.Result as string);
            else
                ErrorOccured(null);

            this.Cursor = Cursors.Default;
        }

        private void OnProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // Scales a 0 to 100 percentage to the bar's range, multiplying first so integer
            // division keeps precision: 50 percent with Maximum 200 gives 50*200/100 = 100,
            // whereas dividing first would give 0.
            mProgressBarStatus.Value = e.ProgressPercentage * mProgressBarStatus.Maximum / 100;
        }

        private void InformationsCollected(string pathToResultFolder)
        {
            // Only this success path sets the folder path, so after an error or cancel it stays
            // null and the close step finds no folder to delete.
            mPathToResultDirectory = pathToResultFolder;

            // Replacing "&Cancel" tells OnCloseButtonClick that the worker has finished and needs
            // no cancel request.
            mCloseButton.Text = "&Close";

            mInformationLabel.Text = "Data collected. Please send report file.";

            mPictureBox.Image = Properties.Resources.ImageDone;
            mStoreButton.Visible = true;
            mOpenButton.Visible = true;
            mCloseButton.Enabled = true;
            mProgressBarStatus.Visible = false;
        }

        private void ErrorOccured(Exception ex)
        {
            mCloseButton.Text = "&Close";

            mInformationLabel.Text = "Error occured during generating report.";

            mPictureBox.Image = Properties.Resources.ImageDone;
            mStoreButton.Visible = false;
            mOpenButton.Visible = false;
            mCloseButton.Enabled = true;
            mProgressBarStatus.Visible = false;

            if (ex != null)
                MessageBox.Show(this, ex.Message, "Error");
        }

        private void ProcessCanceled()
        {
            mCloseButton.Text = "&Close";

            mInformationLabel.Text = "Process has been canceled...";

            mPictureBox.Image = Properties.Resources.ImageDone;
            mStoreButton.Visible = false;
            mOpenButton.Visible = false;
            mCloseButton.Enabled = true;
            mProgressBarStatus.Visible = false;
        }

        private void OnOpenButtonClick(object sender, EventArgs e)
        {
            ViewFile(mPathToResultDirectory);
        }

        private void OnSaveButtonClick(object sender, EventArgs e)
        {
            SaveFileOnDisc(mPathToResultDirectory);
        }

        private void SaveFileOnDisc(string pathToResultDirectory)
        {
            using (SaveFileDialog dlgSV = new SaveFileDialog())
            {
                dlgSV.DefaultExt = "zip";
                dlgSV.Filter = "ZIP file (*.zip)|*.zip";
                dlgSV.AddExtension = true;
                dlgSV.RestoreDirectory = true;
                dlgSV.Title = "Where do you want to save the file?";
                // Suggests a name stamped with year, month, day, hour and minute in the user's
                // documents folder; with OverwritePrompt off, an existing file is accepted without
                // confirmation.
                dlgSV.FileName = String.Format("Report_{0}.zip", DateTime.Now.ToString("yyyy.MM.dd.HH.mm"));
                dlgSV.InitialDirectory = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal);
                dlgSV.OverwritePrompt = false;

                if (dlgSV.ShowDialog(this) == DialogResult.OK)
                {
                    try
                    {
                        // Clears a read-only flag on an existing target so the compression can
                        // write it; errors here are ignored.
                        FileInfo zipFile = new FileInfo(dlgSV.FileName);
                        if (zipFile.Exists && zipFile.IsReadOnly)
                            zipFile.IsReadOnly = false;
                    }
                    catch (Exception) { }

                    string completeInfo = string.Format("File '{0}' saved.\n{1}", dlgSV.FileName, mFinalMessage);

                    try
                    {
                        // CompressFolder signals failure by returning false and may also throw;
                        // both cases end in an error message, and success appends the final
                        // message given to the constructor.
                        if (ArchiveUtilities.CompressFolder(pathToResultDirectory, dlgSV.FileName))
                            MessageBox.Show(this, completeInfo, "Information");
                        else
                            MessageBox.Show("An error occured during the compression process", "Error");
                    }
                    catch (Exception ex)
                    {
                        MessageBox.Show(ex.Message, "Error");
                    }
                }
            }
        }

        private void ViewFile(string pathToResultDirectory)
        {
            // Opens the worker's report file inside the result folder; any failure is shown as a
            // message instead of propagating.
            try { Process.Start(Path.Combine(pathToResultDirectory, mWorker.CollectorsManager.ReportFileName)); }
            catch (Exception ex) { MessageBox.Show(this, ex.Message, "Error"); }
        }

        private void CloseAplication()
        {
            try
            {
                // The result folder is deleted on every close, so the report is lost unless it was
                // stored first; deletion errors are ignored.
                if (Directory.Exists(mPathToResultDirectory))
                    Directory.Delete(mPathToResultDirectory, true);
            }
            catch (Exception) { }

            this.Close();
        }

        private void OnMailButtonClick(object sender, EventArgs e)
        {
            MessageBox.Show("Not supported", "Information");
        }

        private void OnCloseButtonClick(object sender, EventArgs e)
        {
            // The designer's initial "&Cancel" text means the worker is still running; CancelAsync
            // only requests cancellation, and the dialog closes without waiting for it.
            if (mCloseButton.Text == "&Cancel")
                mWorker.CancelAsync();

            CloseAplication();
        }

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.ProgressBar mProgressBarStatus;
        private System.Windows.Forms.Label mInformationLabel;
        private System.Windows.Forms.Button mOpenButton;
        private System.Windows.Forms.Button mStoreButton;
        private System.Windows.Forms.Button mCloseButton;
        private System.Windows.Forms.PictureBox mPictureBox;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;

        /// <summary>
        /// Created by InquiryForm and passed in; this form subscribes to its events but does not
        /// dispose it.
        /// </summary>
        private readonly CollectWorker mWorker;
        private String mFinalMessage = null;
        private String mPathToResultDirectory = null;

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProgressForm));
            this.mProgressBarStatus = new System.Windows.Forms.ProgressBar();
            this.mInformationLabel = new System.Windows.Forms.Label();
            this.mOpenButton = new System.Windows.Forms.Button();
            this.mStoreButton = new System.Windows.Forms.Button();
            this.mCloseButton = new System.Windows.Forms.Button();
            this.mPictureBox = new System.Windows.Forms.PictureBox();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            ((System.ComponentModel.ISupportInitialize)(this.mPictureBox)).BeginInit();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // pbStatus
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.mProgressBarStatus, 4);
            this.mProgressBarStatus.Location = new System.Drawing.Point(35, 35);
            this.mProgressBarStatus.Name = "pbStatus";
            this.mProgressBarStatus.Size = new System.Drawing.Size(338, 23);
            this.mProgressBarStatus.TabIndex = 1;
            // 
            // mInformationLabel
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.mInformationLabel, 4);
            this.mInformationLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mInformationLabel.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mInformationLabel.Location = new System.Drawing.Point(35, 10);
            this.mInformationLabel.Name = "mInformationLabel";
            this.mInformationLabel.Size = new System.Drawing.Size(342, 22);
            this.mInformationLabel.TabIndex = 0;
            this.mInformationLabel.Text = "Please wait. Collecting data in progress...";
            this.mInformationLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mInformationLabel.UseMnemonic = false;
            // 
            // mOpenButton
            // 
            this.mOpenButton.AutoSize = true;
            this.mOpenButton.Location = new System.Drawing.Point(95, 74);
            this.mOpenButton.MinimumSize = new System.Drawing.Size(90, 24);
            this.mOpenButton.Name = "mOpenButton";
            this.mOpenButton.Size = new System.Drawing.Size(90, 24);
            this.mOpenButton.TabIndex = 2;
            this.mOpenButton.Text = "&View";
            this.mOpenButton.UseVisualStyleBackColor = true;
            this.mOpenButton.Visible = false;
            this.mOpenButton.Click += new System.EventHandler(this.OnOpenButtonClick);
            // 
            // mStoreButton
            // 
            this.mStoreButton.AutoSize = true;
            this.mStoreButton.Location = new System.Drawing.Point(191, 74);
            this.mStoreButton.MinimumSize = new System.Drawing.Size(90, 24);
            this.mStoreButton.Name = "mStoreButton";
            this.mStoreButton.Size = new System.Drawing.Size(90, 24);
            this.mStoreButton.TabIndex = 3;
            this.mStoreButton.Text = "&Store on disc";
            this.mStoreButton.UseVisualStyleBackColor = true;
            this.mStoreButton.Visible = false;
            this.mStoreButton.Click += new System.EventHandler(this.OnSaveButtonClick);
            // 
            // mCloseButton
            // 
            this.mCloseButton.AutoSize = true;
            this.mCloseButton.Location = new System.Drawing.Point(287, 74);
            this.mCloseButton.MinimumSize = new System.Drawing.Size(90, 24);
            this.mCloseButton.Name = "mCloseButton";
            this.mCloseButton.Size = new System.Drawing.Size(90, 24);
            this.mCloseButton.TabIndex = 5;
            this.mCloseButton.Text = "&Cancel";
            this.mCloseButton.UseVisualStyleBackColor = true;
            this.mCloseButton.Click += new System.EventHandler(this.OnCloseButtonClick);
            // 
            // pictureBox1
            // 
            this.mPictureBox.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.mPictureBox.Image = Properties.Resources.ImageDone;
            this.mPictureBox.Location = new System.Drawing.Point(10, 13);
            this.mPictureBox.Name = "pictureBox1";
            this.mPictureBox.Size = new System.Drawing.Size(16, 16);
            this.mPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.mPictureBox.TabIndex = 6;
            this.mPictureBox.TabStop = false;
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 8;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 3F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 14F));
            this.tableLayoutPanel1.Controls.Add(this.mCloseButton, 6, 4);
            this.tableLayoutPanel1.Controls.Add(this.mInformationLabel, 3, 1);
            this.tableLayoutPanel1.Controls.Add(this.mProgressBarStatus, 3, 2);
            this.tableLayoutPanel1.Controls.Add(this.mPictureBox, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.mStoreButton, 5, 4);
            this.tableLayoutPanel1.Controls.Add(this.mOpenButton, 4, 4);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 6;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(394, 109);
            this.tableLayoutPanel1.TabIndex = 7;
            // 
            // ProgressForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(394, 109);
            this.ControlBox = false;
            this.Controls.Add(this.tableLayoutPanel1);
            this.DoubleBuffered = true;
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ProgressForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Tortenor Studio Diagnostic Tool";
            ((System.ComponentModel.ISupportInitialize)(this.mPictureBox)).EndInit();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);

        }
    }
}
