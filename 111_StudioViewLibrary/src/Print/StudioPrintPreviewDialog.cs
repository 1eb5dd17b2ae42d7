/*
 * Shows a print preview of a PrintDocument in a scrollable preview control, with toolbar commands
 * to print, zoom and move between pages. The constructor builds the designer controls and a
 * preview control that is kept out of the layout, leaves the form disabled, and shows a marquee
 * progress panel in its place. When the form is shown, a BackgroundWorker computes the preview
 * pages. On completion, UpdateLayout swaps the progress panel for the preview control and sets up
 * the navigation state. After that, the preview's PageChange event keeps the "current/total" page
 * text and the button states in sync, and the print button sends the same document to the system
 * print dialog.
 */
using Melrovex.Common;
using Melrovex.Globalization;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.MsgBox;
using System;
using System.ComponentModel;
using System.Drawing.Printing;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace Studio.View.Library.Print
{
    public class StudioPrintPreviewDialog : Form
    {
        /// <summary>
        /// Its Enable flag is false from construction until UpdateLayout sets it to true once the
        /// preview has been computed.
        /// </summary>
        private CloseButtonManager mCloseButtonManager;
        /// <summary>
        /// Null when the dialog is built from a bare PrintDocument; when set, its DataSelected
        /// value decides whether the print dialog offers a selection range.
        /// </summary>
        private IPrintable mPrintable;
        /// <summary>
        /// Computes the preview pages off the UI thread; it is started in OnShown.
        /// </summary>
        private BackgroundWorker mWorker;

        private IContainer components = null;
        private TableLayoutPanel mProgressTableLayout;
        private ProgressBar mPrintingProgressBar;
        private Label mProgressLabel;
        private ToolStrip mCommandsToolStrip;
        private ToolStripButton mZoomInTSB;
        private ToolStripButton mZoomOutTSB;
        private ToolStripSeparator mToolStripSeparator1;
        private ToolStripButton mPrintTSB;
        private TableLayoutPanel mGeneralTableLayoutPanel;
        private ToolStripSeparator mToolStripSeparator2;
        private ToolStripButton mBeginTSB;
        private ToolStripButton mBackTSB;
        private ToolStripTextBox mPageTSTB;
        private ToolStripButton mNextTSB;
        private ToolStripButton mEndTSB;
        private ToolStripLabel mPageLabel;
        private ToolStripSeparator mToolStripSeparator3;
        private ToolStripButton mCloseTSB;

        /// <summary>
        /// Zero-based index of the first displayed page, read from the preview control's StartPage;
        /// 0 before that control exists.
        /// </summary>
        private int CurrentPage
        {
            get
            {
                if (PrintPreviewControl == null)
                {
                    return 0;
                }
                return PrintPreviewControl.StartPage;
            }
        }
        /// <summary>
        /// Holds the same object as the preview control's Document, so the document that is printed
        /// is the one being previewed.
        /// </summary>
        public PrintDocument Document { get; private set; }        
        private ScrollPrintPreviewControl PrintPreviewControl { get; set; }
        /// <summary>
        /// Page count of the computed preview; 0 before the preview control exists.
        /// </summary>
        private int TotalPages
        {
            get
            {
                if (PrintPreviewControl == null)
                {
                    return 0;
                }
                return PrintPreviewControl.PageCount;
            }
        }

        #region [Constructors]
        /// <summary>
        /// Order matters: InitializeComponent creates the toolbar items that LanguageChanged writes
        /// text into, and the preview control must exist before the public constructors assign its
        /// Document.
        /// </summary>
        internal StudioPrintPreviewDialog()
        {
            InitializeComponent();

            InitializePrintPreviewControl();
            InitializeBackgroundWorker();

            this.LanguageChanged();

            this.mCloseButtonManager = new CloseButtonManager(this);
            this.mCommandsToolStrip.Renderer = new BlackToolStripRenderer(0, 3);
            this.mGeneralTableLayoutPanel.Enabled = false;
            this.mCloseButtonManager.Enable = false;
        }
        public StudioPrintPreviewDialog(PrintDocument document) : this()
        {
            this.mPrintable = null;
            this.PrintPreviewControl.Document = document;
            this.Document = document;
        }
        public StudioPrintPreviewDialog(IPrintable printable) : this()
        {
            this.mPrintable = printable;
            this.PrintPreviewControl.Document = printable.PrintDocument;
            this.Document = printable.PrintDocument;
        }
        #endregion

        #region [Panel Functions]
        /// <summary>
        /// Creates and configures the preview control without adding it to any container;
        /// UpdateLayout inserts it into the grid only after the pages are computed. The null guard
        /// makes repeated calls do nothing.
        /// </summary>
        private void InitializePrintPreviewControl()
        {
            if (this.PrintPreviewControl != null)
            {
                return;
            }

            ScrollPrintPreviewControl aPrintPreviewControl = new ScrollPrintPreviewControl();
            aPrintPreviewControl.AutoZoom = true;
            aPrintPreviewControl.BackColor = System.Drawing.Color.White;
            aPrintPreviewControl.Dock = DockStyle.Fill;
            aPrintPreviewControl.Margin = new Padding(5);
            aPrintPreviewControl.Name = "PrintPreviewControl";
            aPrintPreviewControl.TabIndex = 0;
            aPrintPreviewControl.UseAntiAlias = true;
            aPrintPreviewControl.PageChange += this.OnPageChange;           

            this.PrintPreviewControl = aPrintPreviewControl;
        }
        private void InitializeBackgroundWorker()
        {
            if ( this.mWorker!=null)
            {
                return;
            }

            this.mWorker = new BackgroundWorker();
            this.mWorker.DoWork += this.OnDoWork;            
            this.mWorker.RunWorkerCompleted += this.OnWorkerCompleted;
        }
        /// <summary>
        /// Loads captions from the language resources, and each button's tooltip copies its text.
        /// The close button's caption and tooltip come from different resource keys.
        /// </summary>
        private void LanguageChanged()
        {
            this.Text = LanguageResources.GetString("PrintPreview");

            this.mProgressLabel.Text = LanguageResources.GetString("Printing") + "...";
            this.mPageLabel.Text = LanguageResources.GetString("Page") + ":";

            this.mPrintTSB.Text = LanguageResources.GetString("Print");
            this.mPrintTSB.ToolTipText = this.mPrintTSB.Text;
            this.mNextTSB.Text = LanguageResources.GetString("Next");
            this.mNextTSB.ToolTipText = this.mNextTSB.Text;
            this.mBackTSB.Text = LanguageResources.GetString("Previous");
            this.mBackTSB.ToolTipText = this.mBackTSB.Text;
            this.mBeginTSB.Text = LanguageResources.GetString("First");
            this.mBeginTSB.ToolTipText = this.mBeginTSB.Text;
            this.mEndTSB.Text = LanguageResources.GetString("Last");
            this.mEndTSB.ToolTipText = this.mEndTSB.Text;
            this.mZoomInTSB.Text = LanguageResources.GetString("ZoomIn");
            this.mZoomInTSB.ToolTipText = this.mZoomInTSB.Text;
            this.mZoomOutTSB.Text = LanguageResources.GetString("ZoomOut");
            this.mZoomOutTSB.ToolTipText = this.mZoomOutTSB.Text;
            this.mCloseTSB.Text = LanguageResources.GetString("&Close");
            this.mCloseTSB.ToolTipText = LanguageResources.GetString("Close");
        }
        #endregion          

        #region [WorkerThread Functions]
        /// <summary>
        /// Starting the worker here, rather than in the constructor, lets the form and its progress
        /// panel appear before the pages are computed. base.OnShown sits in finally so the Shown
        /// event still fires if RunWorkerAsync throws, for example when the worker is already busy.
        /// </summary>
        protected override void OnShown(EventArgs e)
        {
            try
            {
                this.mWorker.RunWorkerAsync();
            }            
            finally
            {
                base.OnShown(e);
            }
        }
        /// <summary>
        /// UpdateLayout checks InvokeRequired itself, so this handler does not depend on which
        /// thread raises the completion event.
        /// </summary>
        private void OnWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            this.UpdateLayout();
        }
        /// <summary>
        /// Calls InvalidatePreview and then ComputePreview on the worker thread, so page generation
        /// is not done by the UI thread.
        /// </summary>
        private void OnDoWork(object sender, DoWorkEventArgs e)
        {
            if (this.PrintPreviewControl == null)
            {
                return;
            }

            this.PrintPreviewControl.InvalidatePreview();
            this.PrintPreviewControl.ComputePreview();
        }        
        /// <summary>
        /// Marshals itself onto the UI thread with Invoke when needed. SuspendLayout and
        /// ResumeLayout batch the removal of the progress panel and the insertion of the preview
        /// into the same cell (column 0, row 2). The preview starts on the first page, so Back and
        /// Begin are disabled, and Next and End are enabled only for more than one page.
        /// </summary>
        private void UpdateLayout()
        {
            if (this.InvokeRequired)
            {
                this.Invoke(new MethodInvoker(UpdateLayout));
                return;
            }

            this.SuspendLayout();
            this.mGeneralTableLayoutPanel.Controls.Remove(this.mProgressTableLayout);
            this.mGeneralTableLayoutPanel.Controls.Add(this.PrintPreviewControl, 0, 2);
            this.ResumeLayout();

            this.mGeneralTableLayoutPanel.Enabled = true;
            this.mNextTSB.Enabled = this.PrintPreviewControl.PageCount > 1;
            this.mBackTSB.Enabled = false;
            // For example, with 3 pages this shows "1/3".
            this.mPageTSTB.Text = (this.CurrentPage + 1).ToString() + '/' + this.TotalPages.ToString();
            this.mBeginTSB.Enabled = false;
            this.mEndTSB.Enabled = this.PrintPreviewControl.PageCount > 1;
            this.mCloseButtonManager.Enable = true;
            this.PrintPreviewControl.Focus();
        }
        #endregion

        #region [Button Events]
        /// <summary>
        /// MoveToPage takes a zero-based index. The enable states set in UpdateLayout and
        /// OnPageChange decide when each of these four buttons can be clicked.
        /// </summary>
        private void OnBeginButtonClick(object sender, EventArgs e)
        {
            this.PrintPreviewControl.MoveToPage(0);            
        }
        private void OnBackButtonClick(object sender, EventArgs e)
        {
            this.PrintPreviewControl.MoveToPage(this.CurrentPage - 1);            
        }
        private void OnNextButtonClick(object sender, EventArgs e)
        {
            this.PrintPreviewControl.MoveToPage(this.CurrentPage + 1);
        }
        private void OnEndButtonClick(object sender, EventArgs e)
        {
            this.PrintPreviewControl.MoveToPage(this.TotalPages - 1);            
        }

        /// <summary>
        /// The cap is checked before adding the 0.1 step, so a zoom of 4.95 becomes 5.05 and the
        /// next click is refused. Invalidate repaints the preview at the new zoom.
        /// </summary>
        private void OnZoomInButtonClick(object sender, EventArgs e)
        {
            if (this.PrintPreviewControl.Zoom >= 5d)
            {                
                return;
            }
            this.PrintPreviewControl.Zoom += 0.1;            
            this.PrintPreviewControl.Invalidate();
        }
        /// <summary>
        /// The 0.1 floor is checked before subtracting, so a zoom of 0.15 drops to about 0.05 and
        /// further clicks are refused.
        /// </summary>
        private void OnZoomOutButtonClick(object sender, EventArgs e)
        {
            if (this.PrintPreviewControl.Zoom <= 0.1)
            {
                return;
            }
            this.PrintPreviewControl.Zoom -= 0.1;
            this.PrintPreviewControl.Invalidate();
        }
        /// <summary>
        /// Throws unless the active form from the application controller can be used on the calling
        /// thread. The print dialog is owned by that form.
        /// </summary>
        private void OnPrintButtonClick(object sender, EventArgs e)
        {
            if (ServicesManager.Get<IApplicationController>().GetActiveForm().InvokeRequired)
            {
                throw new InvalidOperationException("Invoke required");
            }

            using (PrintDialog aWindow = new PrintDialog())
            {                
                aWindow.Document = this.Document;
                aWindow.UseEXDialog = true;

                if (this.mPrintable != null)
                {
                    aWindow.AllowSelection = this.mPrintable.DataSelected;
                }

                //Disable the print range selection
                this.Document.PrinterSettings.PrintRange = PrintRange.AllPages;

                // If the dialog is not confirmed, nothing is printed.
                if (aWindow.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK)
                {
                    try
                    {
                        // Print runs synchronously on the UI thread. A Win32Exception is logged
                        // and reported with the process-error message. Any other exception is only
                        // reported with a generic message and is not logged.
                        Document.Print();
                    }
                    catch (Win32Exception aException)
                    {
                        EventLogger.Instance.WriteException(aException);
                        StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                            LanguageResources.GetString("ProcessError"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                    catch (Exception)
                    {
                        StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                            LanguageResources.GetString("UnknownProblemOccurred"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }

                }
            }

        }
        private void OnCloseButtonClick(object sender, EventArgs e)
        {
            this.Close();
        }
        /// <summary>
        /// Handles KeyDown of the page text box and acts only on Return. The regex accepts
        /// "n/total" only when total equals the current page count, so with 12 pages "3/12" yields
        /// "3" and moves to index 2. "3/10" fails the regex, then fails TryParse, and the text is
        /// reset to "current/total". A bare "15" parses but is out of range, so the text is reset
        /// to the current page number alone, without the "/total" suffix.
        /// </summary>
        private void OnCommandsToolStripKeyDown(object sender, KeyEventArgs e)
        {            
            if (e.KeyCode == Keys.Return)
            {                
                int aNumber = 0;
                string aStrNumber = string.Empty;

                if (Regex.IsMatch(this.mPageTSTB.Text, @"^([1-9]\d*/" + this.TotalPages.ToString() + ")$"))
                {
                    aStrNumber = this.mPageTSTB.Text.Split('/')[0];
                }
                else
                {
                    aStrNumber = this.mPageTSTB.Text;
                }
                                
         
                if (int.TryParse(aStrNumber, out aNumber)) //only integer value
                {
                    if (aNumber < 1 || aNumber > this.TotalPages)
                    {
                        this.mPageTSTB.Text = (this.PrintPreviewControl.StartPage + 1).ToString();
                    }
                    else
                    {
                        this.PrintPreviewControl.MoveToPage(aNumber - 1);
                    }
                }
                else 
                {
                    this.mPageTSTB.Text = (this.PrintPreviewControl.StartPage + 1).ToString() + '/' + this.TotalPages.ToString(); 
                }
                // Focus goes back to the preview in every branch.
                this.PrintPreviewControl.Focus();
            }
        }
        /// <summary>
        /// Also wired to the toolbar's DragLeave in InitializeComponent. It discards any
        /// unsubmitted input and restores the "current/total" text.
        /// </summary>
        private void OnCommandsToolStripLeave(object sender, EventArgs e)
        {
             this.mPageTSTB.Text = (this.PrintPreviewControl.StartPage + 1).ToString() + '/' + this.TotalPages.ToString();
        }        
        #endregion

        #region [Preview Events]
        /// <summary>
        /// Recomputes the page text and all four navigation states after each page change. For
        /// example, with 5 pages on index 4, the text shows "5/5", Next and End are disabled, and
        /// Back and Begin are enabled.
        /// </summary>
        private void OnPageChange(object sender, EventArgs e)
        {
            this.mPageTSTB.Text = (this.PrintPreviewControl.StartPage + 1).ToString() + '/' + this.TotalPages.ToString();
            this.mBackTSB.Enabled = this.CurrentPage > 0;
            this.mNextTSB.Enabled = !((this.CurrentPage + 1) == this.TotalPages);
            this.mBeginTSB.Enabled = this.CurrentPage > 0;
            this.mEndTSB.Enabled = this.CurrentPage < (this.TotalPages - 1);
        }
        #endregion

        #region [Designer]
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout: the general grid holds the toolbar in row 0 and the progress panel in
        /// row 2, the 100% row, which UpdateLayout later fills with the preview. Inside the
        /// progress panel, the 50% rows and columns around the auto-sized middle cells center the
        /// label and the marquee bar.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(StudioPrintPreviewDialog));
            this.mProgressTableLayout = new TableLayoutPanel();
            this.mPrintingProgressBar = new ProgressBar();
            this.mProgressLabel = new Label();
            this.mCommandsToolStrip = new ToolStrip();
            this.mPrintTSB = new ToolStripButton();
            this.mToolStripSeparator1 = new ToolStripSeparator();
            this.mZoomOutTSB = new ToolStripButton();
            this.mZoomInTSB = new ToolStripButton();
            this.mToolStripSeparator2 = new ToolStripSeparator();
            this.mPageLabel = new ToolStripLabel();
            this.mBeginTSB = new ToolStripButton();
            this.mBackTSB = new ToolStripButton();
            this.mPageTSTB = new ToolStripTextBox();
            this.mNextTSB = new ToolStripButton();
            this.mEndTSB = new ToolStripButton();
            this.mToolStripSeparator3 = new ToolStripSeparator();
            this.mCloseTSB = new ToolStripButton();
            this.mGeneralTableLayoutPanel = new TableLayoutPanel();
            this.mProgressTableLayout.SuspendLayout();
            this.mCommandsToolStrip.SuspendLayout();
            this.mGeneralTableLayoutPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // mProgressTableLayout
            // 
            this.mProgressTableLayout.ColumnCount = 3;
            this.mProgressTableLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.mProgressTableLayout.ColumnStyles.Add(new ColumnStyle());
            this.mProgressTableLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.mProgressTableLayout.Controls.Add(this.mPrintingProgressBar, 1, 2);
            this.mProgressTableLayout.Controls.Add(this.mProgressLabel, 1, 1);
            this.mProgressTableLayout.Dock = DockStyle.Fill;
            this.mProgressTableLayout.Location = new System.Drawing.Point(3, 40);
            this.mProgressTableLayout.Name = "mProgressTableLayout";
            this.mProgressTableLayout.RowCount = 4;
            this.mProgressTableLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 50F));
            this.mProgressTableLayout.RowStyles.Add(new RowStyle(SizeType.Absolute, 30F));
            this.mProgressTableLayout.RowStyles.Add(new RowStyle());
            this.mProgressTableLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 50F));
            this.mProgressTableLayout.Size = new System.Drawing.Size(578, 639);
            this.mProgressTableLayout.TabIndex = 6;
            // 
            // mPrintingProgressBar
            // 
            this.mPrintingProgressBar.Location = new System.Drawing.Point(214, 324);
            this.mPrintingProgressBar.Name = "mPrintingProgressBar";
            this.mPrintingProgressBar.Size = new System.Drawing.Size(150, 20);
            this.mPrintingProgressBar.Style = ProgressBarStyle.Marquee;
            this.mPrintingProgressBar.TabIndex = 0;
            // 
            // mProgressLabel
            // 
            this.mProgressLabel.AutoSize = true;
            this.mProgressLabel.Dock = DockStyle.Fill;
            this.mProgressLabel.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mProgressLabel.ForeColor = System.Drawing.SystemColors.ControlDark;
            this.mProgressLabel.Location = new System.Drawing.Point(214, 291);
            this.mProgressLabel.Name = "mProgressLabel";
            this.mProgressLabel.Size = new System.Drawing.Size(150, 30);
            this.mProgressLabel.TabIndex = 1;
            this.mProgressLabel.Text = "Printing...";
            this.mProgressLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // mCommandsToolStrip
            // 
            this.mCommandsToolStrip.BackColor = System.Drawing.SystemColors.Control;
            this.mCommandsToolStrip.GripStyle = ToolStripGripStyle.Hidden;
            this.mCommandsToolStrip.Items.AddRange(new ToolStripItem[] {
            this.mPrintTSB,
            this.mToolStripSeparator1,
            this.mZoomOutTSB,
            this.mZoomInTSB,
            this.mToolStripSeparator2,
            this.mPageLabel,
            this.mBeginTSB,
            this.mBackTSB,
            this.mPageTSTB,
            this.mNextTSB,
            this.mEndTSB,
            this.mToolStripSeparator3,
            this.mCloseTSB});
            this.mCommandsToolStrip.Location = new System.Drawing.Point(0, 0);
            this.mCommandsToolStrip.MinimumSize = new System.Drawing.Size(0, 32);
            this.mCommandsToolStrip.Name = "mCommandsToolStrip";
            this.mCommandsToolStrip.Padding = new Padding(3, 0, 1, 0);
            this.mCommandsToolStrip.Size = new System.Drawing.Size(584, 37);
            this.mCommandsToolStrip.Stretch = true;
            this.mCommandsToolStrip.TabIndex = 5;
            this.mCommandsToolStrip.Text = "Commands Tool Strip";
            this.mCommandsToolStrip.DragLeave += new EventHandler(this.OnCommandsToolStripLeave);
            // 
            // mPrintTSB
            // 
            this.mPrintTSB.Image = Studio.View.Library.Properties.Resources.Printer;
            this.mPrintTSB.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mPrintTSB.Name = "mPrintTSB";
            this.mPrintTSB.Padding = new Padding(7);
            this.mPrintTSB.Size = new System.Drawing.Size(66, 34);
            this.mPrintTSB.Text = "Print";
            this.mPrintTSB.Click += new EventHandler(this.OnPrintButtonClick);
            // 
            // mToolStripSeparator1
            // 
            this.mToolStripSeparator1.Name = "mToolStripSeparator1";
            this.mToolStripSeparator1.Size = new System.Drawing.Size(6, 37);
            // 
            // mZoomOutTSB
            // 
            this.mZoomOutTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.mZoomOutTSB.Image = Studio.View.Library.Properties.Resources.ZoomOut;
            this.mZoomOutTSB.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mZoomOutTSB.Name = "mZoomOutTSB";
            this.mZoomOutTSB.Padding = new Padding(7);
            this.mZoomOutTSB.Size = new System.Drawing.Size(34, 34);
            this.mZoomOutTSB.Text = "Zoom out";
            this.mZoomOutTSB.Click += new EventHandler(this.OnZoomOutButtonClick);
            // 
            // mZoomInTSB
            // 
            this.mZoomInTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.mZoomInTSB.Image = Studio.View.Library.Properties.Resources.ZoomIn;
            this.mZoomInTSB.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mZoomInTSB.Name = "mZoomInTSB";
            this.mZoomInTSB.Padding = new Padding(7);
            this.mZoomInTSB.Size = new System.Drawing.Size(34, 34);
            this.mZoomInTSB.Text = "Zoom in ";
            this.mZoomInTSB.Click += new EventHandler(this.OnZoomInButtonClick);
            // 
            // mToolStripSeparator2
            // 
            this.mToolStripSeparator2.Name = "mToolStripSeparator2";
            this.mToolStripSeparator2.Size = new System.Drawing.Size(6, 37);
            // 
            // mPageLabel
            // 
            this.mPageLabel.Name = "mPageLabel";
            this.mPageLabel.Size = new System.Drawing.Size(36, 34);
            this.mPageLabel.Text = "Page:";
            // 
            // mBeginTSB
            // 
            this.mBeginTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.mBeginTSB.Image = Studio.View.Library.Properties.Resources.MoveFirst;
            this.mBeginTSB.Name = "mBeginTSB";
            this.mBeginTSB.Padding = new Padding(3);
            this.mBeginTSB.Size = new System.Drawing.Size(26, 34);
            this.mBeginTSB.Text = "Begin";
            this.mBeginTSB.Click += new EventHandler(this.OnBeginButtonClick);
            // 
            // mBackTSB
            // 
            this.mBackTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.mBackTSB.Image = Studio.View.Library.Properties.Resources.MovePrevious;
            this.mBackTSB.Name = "mBackTSB";
            this.mBackTSB.Padding = new Padding(3);
            this.mBackTSB.Size = new System.Drawing.Size(26, 34);
            this.mBackTSB.Text = "Back button";
            this.mBackTSB.Click += new EventHandler(this.OnBackButtonClick);
            // 
            // mPageTSTB
            // 
            this.mPageTSTB.Margin = new Padding(10, 1, 10, 1);
            this.mPageTSTB.Name = "mPageTSTB";
            this.mPageTSTB.Size = new System.Drawing.Size(60, 35);
            this.mPageTSTB.TextBoxTextAlign = HorizontalAlignment.Center;
            this.mPageTSTB.Leave += new EventHandler(this.OnCommandsToolStripLeave);
            this.mPageTSTB.KeyDown += new KeyEventHandler(this.OnCommandsToolStripKeyDown);
            // 
            // mNextTSB
            // 
            this.mNextTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.mNextTSB.Image = Studio.View.Library.Properties.Resources.MoveNext;
            this.mNextTSB.Name = "mNextTSB";
            this.mNextTSB.Padding = new Padding(3);
            this.mNextTSB.Size = new System.Drawing.Size(26, 34);
            this.mNextTSB.Text = "Next";
            this.mNextTSB.Click += new EventHandler(this.OnNextButtonClick);
            // 
            // mEndTSB
            // 
            this.mEndTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.mEndTSB.Image = Studio.View.Library.Properties.Resources.MoveLast;
            this.mEndTSB.Name = "mEndTSB";
            this.mEndTSB.Padding = new Padding(3);
            this.mEndTSB.Size = new System.Drawing.Size(26, 34);
            this.mEndTSB.Text = "End";
            this.mEndTSB.Click += new EventHandler(this.OnEndButtonClick);
            // 
            // mToolStripSeparator3
            // 
            this.mToolStripSeparator3.Name = "mToolStripSeparator3";
            this.mToolStripSeparator3.Size = new System.Drawing.Size(6, 37);
            // 
            // mCloseTSB
            // 
            this.mCloseTSB.DisplayStyle = ToolStripItemDisplayStyle.Text;
            this.mCloseTSB.Image = ((System.Drawing.Image)(resources.GetObject("mCloseTSB.Image")));
            this.mCloseTSB.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mCloseTSB.Name = "mCloseTSB";
            this.mCloseTSB.Padding = new Padding(3);
            this.mCloseTSB.Size = new System.Drawing.Size(46, 34);
            this.mCloseTSB.Text = "Close";
            this.mCloseTSB.Click += new EventHandler(this.OnCloseButtonClick);
            // 
            // mGeneralTableLayoutPanel
            // 
            this.mGeneralTableLayoutPanel.ColumnCount = 1;
            this.mGeneralTableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.mGeneralTableLayoutPanel.Controls.Add(this.mCommandsToolStrip, 0, 0);
            this.mGeneralTableLayoutPanel.Controls.Add(this.mProgressTableLayout, 0, 2);
            this.mGeneralTableLayoutPanel.Dock = DockStyle.Fill;
            this.mGeneralTableLayoutPanel.Location = new System.Drawing.Point(0, 0);
            this.mGeneralTableLayoutPanel.Name = "mGeneralTableLayoutPanel";
            this.mGeneralTableLayoutPanel.RowCount = 3;
            this.mGeneralTableLayoutPanel.RowStyles.Add(new RowStyle());
            this.mGeneralTableLayoutPanel.RowStyles.Add(new RowStyle());
            this.mGeneralTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.mGeneralTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.mGeneralTableLayoutPanel.Size = new System.Drawing.Size(584, 682);
            this.mGeneralTableLayoutPanel.TabIndex = 4;
            // 
            // StudioPrintPreviewDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(584, 682);
            this.Controls.Add(this.mGeneralTableLayoutPanel);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimumSize = new System.Drawing.Size(500, 480);
            this.Name = "StudioPrintPreviewDialog";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Print Preview";
            this.mProgressTableLayout.ResumeLayout(false);
            this.mProgressTableLayout.PerformLayout();
            this.mCommandsToolStrip.ResumeLayout(false);
            this.mCommandsToolStrip.PerformLayout();
            this.mGeneralTableLayoutPanel.ResumeLayout(false);
            this.mGeneralTableLayoutPanel.PerformLayout();
            this.ResumeLayout(false);
        }
        #endregion
    }
}
