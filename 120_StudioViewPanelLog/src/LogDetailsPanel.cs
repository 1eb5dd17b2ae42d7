/*
 * Shows the fields of one event log entry and its message in a dockable panel, and lets the user
 * step to the previous or next entry or copy it through the owning LogPanel. Setting EventLogEntry
 * calls UpdateView, which first empties every field with ClearView and then refills the labels,
 * picks a severity icon and sets the toolbar buttons from the parent's CanSelectNext and
 * CanSelectPrevious. The navigation clicks ask the parent to move and then set both arrow buttons
 * again from its answers. Label texts come from a resource manager through ChangeLanguage, which
 * OnLoad calls at run time.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using System.Diagnostics.CodeAnalysis;
using Melrovex.Globalization;
using Studio.View.Library;
using Studio.View.Controls;
using Studio.View.Panel.Log.Properties;
using WinFormsUI.Docking;
using IResourceManager = Melrovex.Globalization.IResourceManager;

namespace Studio.View.Panel.Log
{
    public class LogDetailsPanel : DockContent, IView
    {
        #region Attributs

        /// <summary>
        /// Owning list panel that navigation and copy are sent to; may be null, and then the three
        /// click handlers do nothing.
        /// </summary>
        private LogPanel mParent;
        /// <summary>
        /// Entry currently shown; null means the view stays empty and all buttons stay disabled.
        /// </summary>
        private EventLogEntry mEventLogEntry;

        private IContainer components;
        private TableLayoutPanel mTableLayoutPanel;
        private Label mValueComputer;
        private Label mValueCategory;
        private Label mLabelEventId;
        private Label mValueSource;
        private Label mValueUser;
        private Label mLabelComputer;
        private Label mLabelCategory;
        private Label mValueTime;
        private Label mLabelUser;
        private Label mLabelSource;
        private Label mValueDate;
        private Label mValueType;
        private Label mLabelTime;
        private Label mLabelType;
        private Label mLabelDate;
        private Label mValueEventId;
        private Label mLabelDescription;
        private ToolStrip mToolStrip;
        private ToolStripButton mTSBUp;
        private ToolStripButton mTSBDown;
        private ToolStripSeparator toolStripSeparator1;
        private ToolStripButton mTSBCopy;
        private Label mLabelIcon;
        private System.Windows.Forms.Panel mPanelHeader;
        private TableLayoutPanel mTableLayoutPanelTop;
        private RichTextBox mTextBoxDescription;
        /// <summary>
        /// Blank 16x16 image that UpdateView puts in the icon label first, so an entry type with no
        /// icon case shows nothing instead of the previous icon or the designer's image.
        /// </summary>
        private Image imgEmpty = new Bitmap(16, 16);
        #endregion Attributs

        #region Ctor
        public LogDetailsPanel(LogPanel parent)
        {
            mParent = parent;
      
            // Must run before ClearView below, because ClearView writes to the controls it
            // creates.
            InitializeComponent();            
           
            mToolStrip.Renderer = new RoundLessToolStripRenderer();
            ClearView();

            if(mParent == null)
            {
                mTSBCopy.Enabled = false;
                mTSBDown.Enabled = false;
                mTSBUp.Enabled = false;
            }
        }

        protected override void OnLoad(EventArgs e)
        {
            if (!DesignMode)
            {
                // Skipped in the designer so the form can be edited without the runtime resource
                // manager.
                ChangeLanguage(LanguageResources.Manager);
            }
            
            base.OnLoad(e);
        }
        #endregion Ctor

        #region Accessor

        /// <summary>
        /// Gets or sets the current event log entry displayed in this window.
        /// </summary>
        /// <value>The event log entry.</value>
        public EventLogEntry EventLogEntry
        {
            get
            {
                return mEventLogEntry;
            }
            set
            {
                mEventLogEntry = value;
                // Each assignment redraws at once; assigning null clears the fields and disables
                // the buttons.
                UpdateView();
            }
        }

        #endregion Accessor
        #region Method
        /// <summary>
        /// Clears the view.
        /// </summary>
        public void ClearView()
        {
            if (!DesignMode)
            {
                mValueCategory.Text = string.Empty;
                mValueComputer.Text = string.Empty;
                mValueDate.Text = string.Empty;
                mValueEventId.Text = string.Empty;
                mValueSource.Text = string.Empty;
                mValueTime.Text = string.Empty;
                mValueType.Text = string.Empty;
                mValueUser.Text = string.Empty;
                mTextBoxDescription.Clear();

                mTSBCopy.Enabled = false;
                mTSBDown.Enabled = false;
                mTSBUp.Enabled = false;
            }
        }

        /// <summary>
        /// Displays the event log entry in the details panel.
        /// </summary>
        public void UpdateView()
        {
            // Layout stays suspended while about a dozen controls change, so they are laid out
            // once; both the early return and the normal path resume the inner table before the
            // panel itself.
            SuspendLayout();
            mTableLayoutPanel.SuspendLayout();

            // Disables all buttons; only the non-null path below enables them again.
            ClearView();
            if (mEventLogEntry == null)
            {
                mTableLayoutPanel.ResumeLayout();
                ResumeLayout();
                return;
            }

            mValueCategory.Text = mEventLogEntry.Category;
            mValueComputer.Text = mEventLogEntry.MachineName;
            // Date and time are two views of the same TimeGenerated value, formatted in the
            // current culture, while the ID uses the invariant culture so it never gets group
            // separators.
            mValueDate.Text = mEventLogEntry.TimeGenerated.ToShortDateString();
            mValueEventId.Text = mEventLogEntry.InstanceId.ToString(CultureInfo.InvariantCulture);
            mValueSource.Text = mEventLogEntry.Source;
            mValueTime.Text = mEventLogEntry.TimeGenerated.ToLongTimeString();
            mValueType.Text = mEventLogEntry.EntryType.ToString();
            mValueUser.Text = mEventLogEntry.UserName;

            mLabelIcon.Image = imgEmpty;
            Bitmap iconLevelImg = null;

            // Error and FailureAudit map to one icon and Information and SuccessAudit to another;
            // any other value leaves iconLevelImg null, so the blank image stays.
            switch (mEventLogEntry.EntryType)
            {
                case EventLogEntryType.Error:
                case EventLogEntryType.FailureAudit:
                    iconLevelImg = Resources.CriticalError;
                    break;
                    
                case EventLogEntryType.Information:
                case EventLogEntryType.SuccessAudit:
                    iconLevelImg = Resources.InfoBubble;
                    break;

                case EventLogEntryType.Warning:
                    iconLevelImg = Resources.Warning;
                    break;
            }

            if (iconLevelImg != null)
            {
                // Changes the bitmap in place before it is shown in the icon label.
                iconLevelImg.MakeTransparent();
                mLabelIcon.Image = iconLevelImg;
            }
            
            mTextBoxDescription.Text = mEventLogEntry.Message;

            mTableLayoutPanel.ResumeLayout();

            if(mParent != null)
            {
                // The arrows follow the parent's flags; without a parent they stay disabled, but
                // Copy is still enabled just below.
                mTSBDown.Enabled = mParent.CanSelectNext;
                mTSBUp.Enabled = mParent.CanSelectPrevious;
            }

            mTSBCopy.Enabled = true;

            ResumeLayout();
        }

        /// <summary>
        /// Selects previously event log entry in the list.
        /// </summary>
        private void mButtonUp_Click(object sender, EventArgs e)
        {
            if(mParent != null)
            {
                // The result of SelectPrevious becomes the Up button state, and Down is read again
                // because moving back can make a next entry available.
                mTSBUp.Enabled = mParent.SelectPrevious();
                mTSBDown.Enabled = mParent.CanSelectNext;
            }            
        }

        /// <summary>
        /// Selects next event log entry in the list.
        /// </summary>
        private void mButtonDown_Click(object sender, EventArgs e)
        {
            if (mParent != null)
            {
                // Mirror of the Up handler: SelectNext's result sets Down, and Up is read again
                // after the move.
                mTSBDown.Enabled = mParent.SelectNext();
                mTSBUp.Enabled = mParent.CanSelectPrevious;
            }                         
        }

        /// <summary>
        /// Copies current entry details to clipboard.
        /// </summary>
        private void mButtonCopy_Click(object sender, EventArgs e)
        {
            if (mParent != null)
            {
                // The text copied to the clipboard is built by the parent, not from this panel's
                // labels.
                mParent.CopyToClipboard();
            }   
        }

        /// <summary>
        /// Enlarges the floating window if it is smaller than the minimum size of the panel.
        /// </summary>
        /// <param name="e">EventArgs that contains the event data.</param>
        [SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
        protected override void OnDockStateChanged(EventArgs e)
        {
            base.OnDockStateChanged(e);

            // Only a floating window is resized; its host form grows to the minimum size plus 30
            // pixels, e.g. a width of 400 against a minimum of 485 becomes 515.
            if (DockState == DockState.Float)
            {
                if (ParentForm.Width < MinimumSize.Width)
                {
                    ParentForm.Width = MinimumSize.Width + 30;
                }

                if (ParentForm.Height < MinimumSize.Height)
                {
                    ParentForm.Height = MinimumSize.Height + 30;
                }
            }        
        }
        /// <summary>
        /// Called when language changed.
        /// </summary>
        /// <param name="rm">Resource manager</param>
        public void ChangeLanguage(IResourceManager rm)
        {
            // With no resource manager, the designer texts stay as they are.
            if (rm == null)
            {
                return;
            }

            TabText = rm.GetString("StudioLogEntryDetails");
            // The caption mirrors the tab text, so the docked tab and the floating window show the
            // same title; each field label then gets a colon added after its resource string.
            this.Text = TabText;
            mLabelCategory.Text = rm.GetString("Category") + ":";
            mLabelComputer.Text = rm.GetString("Computer") + ":";
            mLabelDate.Text = rm.GetString("Date") + ":";
            mLabelDescription.Text = rm.GetString("Description") + ":";
            mLabelEventId.Text = rm.GetString("EventID") + ":";
            mLabelSource.Text = rm.GetString("Source") + ":";
            mLabelTime.Text = rm.GetString("Time") + ":";
            mLabelType.Text = rm.GetString("Type") + ":";
            mLabelUser.Text = rm.GetString("User") + ":";

            mTSBCopy.Text = rm.GetString("Copy");
            mTSBDown.ToolTipText = rm.GetString("ShowNextEntry");
            mTSBUp.ToolTipText = rm.GetString("ShowPreviousEntry");
            mTSBCopy.ToolTipText = rm.GetString("CopyTheSelectionToTheClipboard");
        }
        #endregion Method

        #region Designer

        /// <summary>
        /// Releases the resources used by the panel.
        /// </summary>
        /// <param name="disposing">true to release managed resources.</param>
        protected override void Dispose(bool disposing)
        {
            // components holds designer-created non-control resources; the controls are released
            // by base.Dispose.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds an outer grid with 3-pixel edge columns and rows. A header spanning three columns
        /// holds a 3x7 grid with the icon followed by three label and value column pairs, and the
        /// read-only description box spans two columns and two rows. The sample values set here are
        /// replaced with empty text by ClearView at run time.
        /// </summary>
        private void InitializeComponent()
        {
            this.mTableLayoutPanel = new TableLayoutPanel();
            this.mPanelHeader = new System.Windows.Forms.Panel();
            this.mTableLayoutPanelTop = new TableLayoutPanel();
            this.mValueUser = new Label();
            this.mValueComputer = new Label();
            this.mLabelUser = new Label();
            this.mValueSource = new Label();
            this.mLabelComputer = new Label();
            this.mValueCategory = new Label();
            this.mValueEventId = new Label();
            this.mLabelEventId = new Label();
            this.mLabelCategory = new Label();
            this.mLabelSource = new Label();
            this.mValueTime = new Label();
            this.mLabelIcon = new Label();
            this.mValueDate = new Label();
            this.mLabelTime = new Label();
            this.mValueType = new Label();
            this.mLabelType = new Label();
            this.mLabelDate = new Label();
            this.mLabelDescription = new Label();
            this.mTextBoxDescription = new RichTextBox();
            this.mToolStrip = new ToolStrip();
            this.mTSBUp = new ToolStripButton();
            this.mTSBDown = new ToolStripButton();
            this.toolStripSeparator1 = new ToolStripSeparator();
            this.mTSBCopy = new ToolStripButton();
            this.mTableLayoutPanel.SuspendLayout();
            this.mPanelHeader.SuspendLayout();
            this.mTableLayoutPanelTop.SuspendLayout();
            this.mToolStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // mTableLayoutPanel
            // 
            this.mTableLayoutPanel.BackColor = Color.Transparent;
            this.mTableLayoutPanel.BackgroundImageLayout = ImageLayout.None;
            this.mTableLayoutPanel.ColumnCount = 5;
            this.mTableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 3F));
            this.mTableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
            this.mTableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 150F));
            this.mTableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.mTableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 3F));
            this.mTableLayoutPanel.Controls.Add(this.mPanelHeader, 1, 1);
            this.mTableLayoutPanel.Controls.Add(this.mLabelDescription, 1, 2);
            this.mTableLayoutPanel.Controls.Add(this.mTextBoxDescription, 2, 2);
            this.mTableLayoutPanel.Dock = DockStyle.Fill;
            this.mTableLayoutPanel.GrowStyle = TableLayoutPanelGrowStyle.FixedSize;
            this.mTableLayoutPanel.Location = new Point(0, 25);
            this.mTableLayoutPanel.Name = "mTableLayoutPanel";
            this.mTableLayoutPanel.RowCount = 5;
            this.mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 3F));
            this.mTableLayoutPanel.RowStyles.Add(new RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 23F));
            this.mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 3F));
            this.mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.mTableLayoutPanel.Size = new Size(479, 203);
            this.mTableLayoutPanel.TabIndex = 1;
            // 
            // mPanelHeader
            // 
            this.mTableLayoutPanel.SetColumnSpan(this.mPanelHeader, 3);
            this.mPanelHeader.Controls.Add(this.mTableLayoutPanelTop);
            this.mPanelHeader.Dock = DockStyle.Fill;
            this.mPanelHeader.Location = new Point(6, 6);
            this.mPanelHeader.Name = "mPanelHeader";
            this.mPanelHeader.Size = new Size(467, 77);
            this.mPanelHeader.TabIndex = 3;
            // 
            // mTableLayoutPanelTop
            // 
            this.mTableLayoutPanelTop.ColumnCount = 7;
            this.mTableLayoutPanelTop.ColumnStyles.Add(new ColumnStyle());
            this.mTableLayoutPanelTop.ColumnStyles.Add(new ColumnStyle());
            this.mTableLayoutPanelTop.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.33333F));
            this.mTableLayoutPanelTop.ColumnStyles.Add(new ColumnStyle());
            this.mTableLayoutPanelTop.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.33333F));
            this.mTableLayoutPanelTop.ColumnStyles.Add(new ColumnStyle());
            this.mTableLayoutPanelTop.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.33333F));
            this.mTableLayoutPanelTop.Controls.Add(this.mValueUser, 6, 1);
            this.mTableLayoutPanelTop.Controls.Add(this.mValueComputer, 6, 0);
            this.mTableLayoutPanelTop.Controls.Add(this.mLabelUser, 5, 1);
            this.mTableLayoutPanelTop.Controls.Add(this.mValueSource, 4, 0);
            this.mTableLayoutPanelTop.Controls.Add(this.mLabelComputer, 5, 0);
            this.mTableLayoutPanelTop.Controls.Add(this.mValueCategory, 4, 1);
            this.mTableLayoutPanelTop.Controls.Add(this.mValueEventId, 4, 2);
            this.mTableLayoutPanelTop.Controls.Add(this.mLabelEventId, 3, 2);
            this.mTableLayoutPanelTop.Controls.Add(this.mLabelCategory, 3, 1);
            this.mTableLayoutPanelTop.Controls.Add(this.mLabelSource, 3, 0);
            this.mTableLayoutPanelTop.Controls.Add(this.mValueTime, 2, 1);
            this.mTableLayoutPanelTop.Controls.Add(this.mLabelIcon, 0, 0);
            this.mTableLayoutPanelTop.Controls.Add(this.mValueDate, 2, 2);
            this.mTableLayoutPanelTop.Controls.Add(this.mLabelTime, 1, 1);
            this.mTableLayoutPanelTop.Controls.Add(this.mValueType, 2, 0);
            this.mTableLayoutPanelTop.Controls.Add(this.mLabelType, 1, 0);
            this.mTableLayoutPanelTop.Controls.Add(this.mLabelDate, 1, 2);
            this.mTableLayoutPanelTop.Dock = DockStyle.Fill;
            this.mTableLayoutPanelTop.Location = new Point(0, 0);
            this.mTableLayoutPanelTop.Name = "mTableLayoutPanelTop";
            this.mTableLayoutPanelTop.RowCount = 3;
            this.mTableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 33.33333F));
            this.mTableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 33.33333F));
            this.mTableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 33.33333F));
            this.mTableLayoutPanelTop.Size = new Size(467, 77);
            this.mTableLayoutPanelTop.TabIndex = 3;
            // 
            // mValueUser
            // 
            this.mValueUser.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            this.mValueUser.AutoSize = true;
            this.mValueUser.BackColor = Color.Transparent;
            this.mValueUser.Font = new Font("Tahoma", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(238)));
            this.mValueUser.Location = new Point(376, 31);
            this.mValueUser.Margin = new Padding(5);
            this.mValueUser.MinimumSize = new Size(50, 0);
            this.mValueUser.Name = "mValueUser";
            this.mValueUser.Size = new Size(86, 13);
            this.mValueUser.TabIndex = 5;
            this.mValueUser.Text = "N/A";
            this.mValueUser.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mValueComputer
            // 
            this.mValueComputer.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            this.mValueComputer.AutoSize = true;
            this.mValueComputer.BackColor = Color.Transparent;
            this.mValueComputer.Font = new Font("Tahoma", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(238)));
            this.mValueComputer.Location = new Point(376, 6);
            this.mValueComputer.Margin = new Padding(5);
            this.mValueComputer.MinimumSize = new Size(50, 0);
            this.mValueComputer.Name = "mValueComputer";
            this.mValueComputer.Size = new Size(86, 13);
            this.mValueComputer.TabIndex = 9;
            this.mValueComputer.Text = "N/A";
            this.mValueComputer.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mLabelUser
            // 
            this.mLabelUser.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            this.mLabelUser.AutoSize = true;
            this.mLabelUser.BackColor = Color.Transparent;
            this.mLabelUser.Location = new Point(311, 30);
            this.mLabelUser.Name = "mLabelUser";
            this.mLabelUser.Size = new Size(57, 15);
            this.mLabelUser.TabIndex = 4;
            this.mLabelUser.Text = "User:";
            this.mLabelUser.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mValueSource
            // 
            this.mValueSource.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            this.mValueSource.AutoSize = true;
            this.mValueSource.BackColor = Color.Transparent;
            this.mValueSource.Font = new Font("Tahoma", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(238)));
            this.mValueSource.Location = new Point(218, 5);
            this.mValueSource.Margin = new Padding(5);
            this.mValueSource.MinimumSize = new Size(50, 0);
            this.mValueSource.Name = "mValueSource";
            this.mValueSource.Size = new Size(85, 15);
            this.mValueSource.TabIndex = 9;
            this.mValueSource.Text = "Sample App";
            this.mValueSource.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mLabelComputer
            // 
            this.mLabelComputer.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            this.mLabelComputer.AutoSize = true;
            this.mLabelComputer.BackColor = Color.Transparent;
            this.mLabelComputer.Location = new Point(311, 5);
            this.mLabelComputer.Name = "mLabelComputer";
            this.mLabelComputer.Size = new Size(57, 15);
            this.mLabelComputer.TabIndex = 8;
            this.mLabelComputer.Text = "Computer:";
            this.mLabelComputer.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mValueCategory
            // 
            this.mValueCategory.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            this.mValueCategory.AutoSize = true;
            this.mValueCategory.BackColor = Color.Transparent;
            this.mValueCategory.Font = new Font("Tahoma", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(238)));
            this.mValueCategory.Location = new Point(218, 31);
            this.mValueCategory.Margin = new Padding(5);
            this.mValueCategory.MinimumSize = new Size(50, 0);
            this.mValueCategory.Name = "mValueCategory";
            this.mValueCategory.Size = new Size(85, 13);
            this.mValueCategory.TabIndex = 11;
            this.mValueCategory.Text = "N/A";
            this.mValueCategory.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mValueEventId
            // 
            this.mValueEventId.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            this.mValueEventId.AutoSize = true;
            this.mValueEventId.BackColor = Color.Transparent;
            this.mValueEventId.Font = new Font("Tahoma", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(238)));
            this.mValueEventId.Location = new Point(218, 57);
            this.mValueEventId.Margin = new Padding(5);
            this.mValueEventId.MinimumSize = new Size(50, 0);
            this.mValueEventId.Name = "mValueEventId";
            this.mValueEventId.Size = new Size(85, 13);
            this.mValueEventId.TabIndex = 13;
            this.mValueEventId.Text = "N/A";
            this.mValueEventId.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mLabelEventId
            // 
            this.mLabelEventId.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            this.mLabelEventId.AutoSize = true;
            this.mLabelEventId.BackColor = Color.Transparent;
            this.mLabelEventId.Location = new Point(157, 56);
            this.mLabelEventId.Name = "mLabelEventId";
            this.mLabelEventId.Size = new Size(53, 15);
            this.mLabelEventId.TabIndex = 12;
            this.mLabelEventId.Text = "Event ID:";
            this.mLabelEventId.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mLabelCategory
            // 
            this.mLabelCategory.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            this.mLabelCategory.AutoSize = true;
            this.mLabelCategory.BackColor = Color.Transparent;
            this.mLabelCategory.Location = new Point(157, 30);
            this.mLabelCategory.Name = "mLabelCategory";
            this.mLabelCategory.Size = new Size(53, 15);
            this.mLabelCategory.TabIndex = 10;
            this.mLabelCategory.Text = "Category:";
            this.mLabelCategory.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mLabelSource
            // 
            this.mLabelSource.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            this.mLabelSource.AutoSize = true;
            this.mLabelSource.BackColor = Color.Transparent;
            this.mLabelSource.Location = new Point(157, 5);
            this.mLabelSource.Name = "mLabelSource";
            this.mLabelSource.Size = new Size(53, 15);
            this.mLabelSource.TabIndex = 8;
            this.mLabelSource.Text = "Source:";
            this.mLabelSource.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mValueTime
            // 
            this.mValueTime.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            this.mValueTime.AutoSize = true;
            this.mValueTime.BackColor = Color.Transparent;
            this.mValueTime.Font = new Font("Tahoma", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(238)));
            this.mValueTime.Location = new Point(64, 31);
            this.mValueTime.Margin = new Padding(5);
            this.mValueTime.MinimumSize = new Size(50, 0);
            this.mValueTime.Name = "mValueTime";
            this.mValueTime.Size = new Size(85, 13);
            this.mValueTime.TabIndex = 3;
            this.mValueTime.Text = "00:00:00";
            this.mValueTime.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mLabelIcon
            // 
            this.mLabelIcon.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.mLabelIcon.BackColor = Color.Transparent;
            this.mLabelIcon.Image = Resources.PanelEvents;
            this.mLabelIcon.Location = new Point(0, 0);
            this.mLabelIcon.Margin = new Padding(0);
            this.mLabelIcon.Name = "mLabelIcon";
            this.mLabelIcon.Size = new Size(20, 25);
            this.mLabelIcon.TabIndex = 3;
            this.mLabelIcon.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mValueDate
            // 
            this.mValueDate.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            this.mValueDate.AutoSize = true;
            this.mValueDate.BackColor = Color.Transparent;
            this.mValueDate.Font = new Font("Tahoma", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(238)));
            this.mValueDate.Location = new Point(64, 57);
            this.mValueDate.Margin = new Padding(5);
            this.mValueDate.MinimumSize = new Size(50, 0);
            this.mValueDate.Name = "mValueDate";
            this.mValueDate.Size = new Size(85, 13);
            this.mValueDate.TabIndex = 1;
            this.mValueDate.Text = "1977-02-10";
            this.mValueDate.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mLabelTime
            // 
            this.mLabelTime.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            this.mLabelTime.AutoSize = true;
            this.mLabelTime.BackColor = Color.Transparent;
            this.mLabelTime.Location = new Point(23, 30);
            this.mLabelTime.Name = "mLabelTime";
            this.mLabelTime.Size = new Size(33, 15);
            this.mLabelTime.TabIndex = 2;
            this.mLabelTime.Text = "Time:";
            this.mLabelTime.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mValueType
            // 
            this.mValueType.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            this.mValueType.AutoSize = true;
            this.mValueType.BackColor = Color.Transparent;
            this.mValueType.Font = new Font("Tahoma", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(238)));
            this.mValueType.Location = new Point(64, 6);
            this.mValueType.Margin = new Padding(5);
            this.mValueType.MinimumSize = new Size(50, 0);
            this.mValueType.Name = "mValueType";
            this.mValueType.Size = new Size(85, 13);
            this.mValueType.TabIndex = 3;
            this.mValueType.Text = "N/A";
            this.mValueType.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mLabelType
            // 
            this.mLabelType.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            this.mLabelType.AutoSize = true;
            this.mLabelType.BackColor = Color.Transparent;
            this.mLabelType.ImageAlign = ContentAlignment.MiddleLeft;
            this.mLabelType.Location = new Point(23, 5);
            this.mLabelType.Name = "mLabelType";
            this.mLabelType.Size = new Size(33, 15);
            this.mLabelType.TabIndex = 2;
            this.mLabelType.Text = "Type:";
            this.mLabelType.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mLabelDate
            // 
            this.mLabelDate.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            this.mLabelDate.AutoSize = true;
            this.mLabelDate.BackColor = Color.Transparent;
            this.mLabelDate.Location = new Point(23, 56);
            this.mLabelDate.Name = "mLabelDate";
            this.mLabelDate.Size = new Size(33, 15);
            this.mLabelDate.TabIndex = 1;
            this.mLabelDate.Text = "Date:";
            this.mLabelDate.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mLabelDescription
            // 
            this.mLabelDescription.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            this.mLabelDescription.AutoSize = true;
            this.mLabelDescription.BackColor = Color.Transparent;
            this.mLabelDescription.Location = new Point(6, 90);
            this.mLabelDescription.Name = "mLabelDescription";
            this.mLabelDescription.Size = new Size(64, 15);
            this.mLabelDescription.TabIndex = 14;
            this.mLabelDescription.Text = "Description:";
            this.mLabelDescription.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mTextBoxDescription
            // 
            this.mTableLayoutPanel.SetColumnSpan(this.mTextBoxDescription, 2);
            this.mTextBoxDescription.Dock = DockStyle.Fill;
            this.mTextBoxDescription.Location = new Point(76, 89);
            this.mTextBoxDescription.Name = "mTextBoxDescription";
            this.mTextBoxDescription.ReadOnly = true;
            this.mTableLayoutPanel.SetRowSpan(this.mTextBoxDescription, 2);
            this.mTextBoxDescription.ScrollBars = RichTextBoxScrollBars.Vertical;
            this.mTextBoxDescription.Size = new Size(397, 108);
            this.mTextBoxDescription.TabIndex = 16;
            this.mTextBoxDescription.Text = "";
            // 
            // mToolStrip
            // 
            this.mToolStrip.GripStyle = ToolStripGripStyle.Hidden;
            this.mToolStrip.Items.AddRange(new ToolStripItem[] {
            this.mTSBUp,
            this.mTSBDown,
            this.toolStripSeparator1,
            this.mTSBCopy});
            this.mToolStrip.Location = new Point(0, 0);
            this.mToolStrip.Name = "mToolStrip";
            this.mToolStrip.Size = new Size(479, 25);
            this.mToolStrip.Stretch = true;
            this.mToolStrip.TabIndex = 2;
            this.mToolStrip.Text = "toolStrip1";
            // 
            // mTSBUp
            // 
            this.mTSBUp.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.mTSBUp.Image = Resources.FillUpHS;
            this.mTSBUp.ImageTransparentColor = Color.Magenta;
            this.mTSBUp.Name = "mTSBUp";
            this.mTSBUp.Size = new Size(23, 22);
            this.mTSBUp.Text = "Show previous entry";
            this.mTSBUp.Click += new EventHandler(this.mButtonUp_Click);
            // 
            // mTSBDown
            // 
            this.mTSBDown.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.mTSBDown.Image = Resources.FillDownHS;
            this.mTSBDown.ImageTransparentColor = Color.Magenta;
            this.mTSBDown.Name = "mTSBDown";
            this.mTSBDown.Size = new Size(23, 22);
            this.mTSBDown.Text = "Show next entry";
            this.mTSBDown.Click += new EventHandler(this.mButtonDown_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new Size(6, 25);
            // 
            // mTSBCopy
            // 
            this.mTSBCopy.Image = Resources.CopyHS;
            this.mTSBCopy.ImageTransparentColor = Color.Magenta;
            this.mTSBCopy.Name = "mTSBCopy";
            this.mTSBCopy.Size = new Size(55, 22);
            this.mTSBCopy.Text = "Copy";
            this.mTSBCopy.ToolTipText = "Copy current entry details to clipboard";
            this.mTSBCopy.Click += new EventHandler(this.mButtonCopy_Click);
            // 
            // LogDetailsPanel
            // 
            this.AutoScaleDimensions = new SizeF(6F, 15F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.AutoScroll = true;
            this.AutoScrollMargin = new Size(150, 100);
            this.AutoScrollMinSize = new Size(150, 100);
            this.BackColor = Color.White;
            this.ClientSize = new Size(479, 228);
            this.Controls.Add(this.mTableLayoutPanel);
            this.Controls.Add(this.mToolStrip);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.HideOnClose = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new Size(485, 253);
            this.Name = "LogDetailsPanel";
            this.ShowHint = DockState.Float;
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.TabText = "Log entry details";
            this.Text = "Log entry details";
            this.ToolTipText = "Log entry details";
            this.mTableLayoutPanel.ResumeLayout(false);
            this.mTableLayoutPanel.PerformLayout();
            this.mPanelHeader.ResumeLayout(false);
            this.mTableLayoutPanelTop.ResumeLayout(false);
            this.mTableLayoutPanelTop.PerformLayout();
            this.mToolStrip.ResumeLayout(false);
            this.mToolStrip.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion Designer
    }
}
