/*
 * Runs a tabbed questionnaire. When the form is first shown, it reads question groups from an XML
 * file into tab pages and records for each tab whether its answers are collectable. Previous and
 * Next walk the pages in order, and UnableEnableButtons keeps the buttons in step with the
 * selected tab, attaching a finish handler to Next only while the last page is selected. Finishing
 * hides the form, turns the group boxes on collectable pages into collectors on the shared
 * CollectWorker, and runs that worker in a modal ProgressForm.
 */
using System;
using System.Drawing;
using System.IO;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using FennoZa.S1.Studio.DiagnosticTool.Base;

namespace FennoZa.S1.Studio.DiagnosticTool.Information
{
    public class InquiryForm : Form
    {
        /// <summary>
        /// Setting this changes the file read in OnShown, so it must be set before the form is
        /// shown; the constructor's existence check always uses the default path.
        /// </summary>
        public string ConfigFile { get { return mFilePath; } set { mFilePath = value; } }
        public bool[] CollectableTable { get { return collectableTable; } set { collectableTable = value; } }

        private readonly CollectWorker mWorker = new CollectWorker();
        private QuestionsXmlReader reader = null;
        private string mFinalMessage = "Please login to www.support.example for receiving technical support in your country.";
        private string mFilePath = "Questions.xml";
        private bool[] collectableTable = null;

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Button mPreviousButton;
        private System.Windows.Forms.Button mNextButton;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.TabControl mTabControl;
        private System.Windows.Forms.Button btBackToMainPage;

        public InquiryForm()
        {
            // A missing file only raises a warning; construction continues, and any failure of the
            // later read is reported in OnShown.
            if (!File.Exists(mFilePath))
                MessageBox.Show(String.Format("File {0} doesn't exist.", mFilePath), VersionInfo.AssemblyProduct);

            InitializeComponent();
            this.Text = String.Format("{0} V{1}", VersionInfo.AssemblyProduct, VersionInfo.AssemblyVersionShort);
        }

        protected override void OnShown(EventArgs e)
        {
            try
            {
                // The tab control and button bar start hidden in the designer and are revealed
                // only after the pages are built; any exception shows its message and closes the
                // form.
                this.SuspendLayout();

                ReadQuestionsAndPrepareUI();

                mTabControl.Visible = true;
                tableLayoutPanel1.Visible = true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, VersionInfo.AssemblyProduct);
                this.Close();
            }
            finally
            {
                this.ResumeLayout();
                base.OnShown(e);
            }
        }

        private void ReadQuestionsAndPrepareUI()
        {
            reader = new QuestionsXmlReader(mFilePath);
            // Sized before the loop because Dequeue shrinks Tabs.Count; entry i belongs to tab
            // page i, which is how OnFinishButtonClick looks it up.
            collectableTable = new bool[reader.Tabs.Count];
            mTabControl.TabPages.Clear();
            int index = 0;
            while (reader.Tabs.Count > 0)
            {
                GroupControl group = reader.Tabs.Dequeue();
                collectableTable[index++] = group.Collectable;
                // index has already been incremented, so page numbers are 1-based: the first group
                // gets 1 while its flag is in collectableTable[0].
                TabPage tabPage = group.ConvertToTabPage(index);
                mTabControl.TabPages.Add(tabPage);
            }
        }

        private void UnableEnableButtons()
        {
            bool bFirst = mTabControl.SelectedIndex == 0;
            bool bLast = mTabControl.SelectedIndex == (mTabControl.TabCount - 1);

            mPreviousButton.Enabled = !bFirst;

            // The trailing space in "Next " marks that OnFinishButtonClick is attached, so
            // repeated calls on the last page subscribe it only once; removing a handler that was
            // never attached does nothing.
            if (bLast)
            {
                if (!mNextButton.Text.Equals("Next "))
                    mNextButton.Click += OnFinishButtonClick;

                mNextButton.Text = "Next ";
            }
            else
            {
                mNextButton.Text = "Next";
                mNextButton.Click -= OnFinishButtonClick;
            }
        }

        /// <summary>
        /// On the last page this runs after OnNextButtonClick, which was subscribed first in
        /// InitializeComponent. Start blocks in a modal dialog, so the finally block disposes the
        /// progress form only after it closes; on an exception this form is shown again.
        /// </summary>
        private void OnFinishButtonClick(object sender, EventArgs e)
        {
            ProgressForm pfrm = null;

            try
            {
                this.Visible = false;

                int tabidx = 0;

                foreach (TabPage item in mTabControl.Controls)
                {
                    if (item != null && collectableTable[tabidx++])
                    {
                        foreach (GroupBox child in item.Controls)
                            mWorker.CollectorsManager.AddCollector(new QuestionsCollector(child, true));
                    }
                }

                pfrm = new ProgressForm(mWorker, mFinalMessage);
                pfrm.Start(this);
                btBackToMainPage.Enabled = false;
            }
            catch (Exception ex)
            {
                this.Visible = true;
                MessageBox.Show(ex.Message, "Error");
            }
            finally
            {
                if (pfrm != null)
                    pfrm.Dispose();
            }
        }

        private void OnPreviousButtonClick(object sender, EventArgs e)
        {
            // Steps the enumerator to the page before the selected one: with SelectedIndex 2 it
            // moves twice, leaving Current on page 1. On page 0 it never moves, and the check
            // below keeps the selection.
            IEnumerator iter = mTabControl.Controls.GetEnumerator();
            int selectedIndex = mTabControl.SelectedIndex;
            int i = -1;

            while (i + 1 != selectedIndex)
            {
                i++;
                iter.MoveNext();
            }

            if (mTabControl.SelectedIndex != 0)
                mTabControl.SelectedTab = (TabPage)iter.Current;

            UnableEnableButtons();
        }

        private void OnNextButtonClick(object sender, EventArgs e)
        {
            IEnumerator iter = mTabControl.Controls.GetEnumerator();

            // After a match the enumerator advances once and that page is selected; later pages no
            // longer match the new selection, so only one step is taken, and on the last page
            // MoveNext fails and nothing changes.
            while (iter.MoveNext())
            {
                if (mTabControl.SelectedTab == (TabPage)iter.Current)
                {
                    if (iter.MoveNext())
                        mTabControl.SelectedTab = (TabPage)iter.Current;
                }
            }

            UnableEnableButtons();
        }

        private void OnTabControlSelectedIndexChanged(object sender, EventArgs e)
        {
            UnableEnableButtons();
        }

        private void button1_Click(object sender, EventArgs e)
        {
            btBackToMainPage.Enabled = false;
            this.Close();
        }

        private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(InquiryForm));
            this.mTabControl = new System.Windows.Forms.TabControl();
            this.mPreviousButton = new System.Windows.Forms.Button();
            this.mNextButton = new System.Windows.Forms.Button();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.btBackToMainPage = new System.Windows.Forms.Button();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // mTabControl
            // 
            this.mTabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mTabControl.ItemSize = new System.Drawing.Size(0, 20);
            this.mTabControl.Location = new System.Drawing.Point(0, 0);
            this.mTabControl.Name = "mTabControl";
            this.mTabControl.SelectedIndex = 0;
            this.mTabControl.Size = new System.Drawing.Size(784, 493);
            this.mTabControl.SizeMode = System.Windows.Forms.TabSizeMode.FillToRight;
            this.mTabControl.TabIndex = 1;
            this.mTabControl.Visible = false;
            this.mTabControl.SelectedIndexChanged += new System.EventHandler(this.OnTabControlSelectedIndexChanged);
            // 
            // mPreviousButton
            // 
            this.mPreviousButton.Enabled = false;
            this.mPreviousButton.Location = new System.Drawing.Point(3, 3);
            this.mPreviousButton.Name = "mPreviousButton";
            this.mPreviousButton.Size = new System.Drawing.Size(80, 25);
            this.mPreviousButton.TabIndex = 4;
            this.mPreviousButton.Text = "Previous";
            this.mPreviousButton.UseVisualStyleBackColor = true;
            this.mPreviousButton.Click += new System.EventHandler(this.OnPreviousButtonClick);
            // 
            // mNextButton
            // 
            this.mNextButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.mNextButton.Location = new System.Drawing.Point(532, 3);
            this.mNextButton.Name = "mNextButton";
            this.mNextButton.Size = new System.Drawing.Size(80, 25);
            this.mNextButton.TabIndex = 5;
            this.mNextButton.Text = "Next";
            this.mNextButton.UseVisualStyleBackColor = true;
            this.mNextButton.Click += new System.EventHandler(this.OnNextButtonClick);
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoSize = true;
            this.tableLayoutPanel1.ColumnCount = 3;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 54.40104F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 24.23023F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 21.36873F));
            this.tableLayoutPanel1.Controls.Add(this.mPreviousButton, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.btBackToMainPage, 2, 0);
            this.tableLayoutPanel1.Controls.Add(this.mNextButton, 1, 0);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 493);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 1;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(784, 31);
            this.tableLayoutPanel1.TabIndex = 6;
            this.tableLayoutPanel1.Visible = false;
            // 
            // btBackToMainPage
            // 
            this.btBackToMainPage.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btBackToMainPage.Location = new System.Drawing.Point(647, 3);
            this.btBackToMainPage.Name = "btBackToMainPage";
            this.btBackToMainPage.Size = new System.Drawing.Size(134, 25);
            this.btBackToMainPage.TabIndex = 6;
            this.btBackToMainPage.Text = "Back to Main Page";
            this.btBackToMainPage.UseVisualStyleBackColor = true;
            this.btBackToMainPage.Click += new System.EventHandler(this.button1_Click);
            // 
            // InquiryForm
            // 
            this.ClientSize = new System.Drawing.Size(784, 524);
            this.Controls.Add(this.mTabControl);
            this.Controls.Add(this.tableLayoutPanel1);
            this.DoubleBuffered = true;
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "InquiryForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Tortenor Studio Diagnostic Tool";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainForm_FormClosing);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
