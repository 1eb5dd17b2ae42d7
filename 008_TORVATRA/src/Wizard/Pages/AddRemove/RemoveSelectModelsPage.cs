/*
 * Shows a wizard page where the user ticks data models to remove in a tree-list view, sees the
 * total size of the ticked models, and moves on to the "OperationProgress" page. The constructor
 * builds the controls, sets the localized texts, registers the one next page and subscribes to the
 * tree view's events. Selection-size events from the tree view flow into InstallSize, which
 * formats the size label and decides whether Next is enabled. ViewChanged is a read-once flag. A
 * view-combo change or a read of Next sets it. EnterPage and every read of ViewChanged clear it.
 */
using TORVATRA.TLV.ExtendedControls;
using TORVATRA.TLV.Models;

namespace TORVATRA.Wizard.Pages.AddRemove
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    using Melrovex.Globalization;
    using Melrovex.TLV.Tree;
    using Melrovex.TLV.Tree.NodeControls;


    public class RemoveSelectModelsPage : TORVATRAPageBase
    {
        /// <summary>
        /// Byte count of the ticked models. EnterPage and every newly attached model reset it to
        /// zero.
        /// </summary>
        private long mInstallSize = 0;
        private bool mViewChanged = false;

        private IContainer components;
        private Label mRemoveDataModelsDescriptionLabel;
        private Label mRemoveDataModelsLabel;
        private ExtendedTreeListView mModelsTreelistView;
        private TreeColumn mModelColumn;
        private TreeColumn mDescriptionColumn;
        private TreeColumn mSuppliersColumn;
        private TreeColumn mLanguageColumn;
        private Label mViewDescriptionLabel;
        private ComboBox mViewCombobox;
        private ImageList mStateIcons;
        private Label mInstallSizeDescription;
        private Label mInstallSizeValueLabel;
        private TableLayoutPanel tableLayoutPanel1;
        private ToolTip mTooltip;

        /// <summary>
        /// The getter clears the flag, so two reads in a row return true and then false unless the
        /// flag is set again in between.
        /// </summary>
        public bool ViewChanged
        {
            get 
            {
                bool lReturn = mViewChanged;
                mViewChanged = false; 
                return lReturn; 
            }
            set { mViewChanged = value;}
        }
        internal long InstallSize
        {
            get { return mInstallSize; }
            // Picks the unit from the raw byte count. Negative values get a localized message. Up
            // to 1,048,576 bytes shows KB, so 524288 becomes "512.00 KB". Up to 1,073,741,824
            // bytes shows MB. Anything above shows GB, so 3221225472 becomes "3.00 GB". The label
            // is rewritten on every set, including zero, which shows "0.00 KB".
            set
            {   
                mInstallSize = value;
                // The value is copied into a double so the divisions below keep their fractional
                // part for the two-decimal format.
                double lVal = value;
                if(value < 0)
                    mInstallSizeValueLabel.Text = LanguageResources.GetString("SizeLessThanZero");
                else if (value <= 1024 * 1024)
                {
                    lVal = lVal / 1024;
                    mInstallSizeValueLabel.Text = string.Format("{0:N2}", lVal);
                    mInstallSizeValueLabel.Text += " KB";
                }
                else if (value > 1024 * 1024 && value <= 1024 * 1024 * 1024)
                {
                    lVal = lVal / 1024 / 1024;
                    mInstallSizeValueLabel.Text = string.Format("{0:N2}", lVal);
                    mInstallSizeValueLabel.Text += " MB";
                }
                else
                {
                    lVal = lVal / 1024 / 1024 / 1024;
                    mInstallSizeValueLabel.Text = string.Format("{0:N2}", lVal);
                    mInstallSizeValueLabel.Text += " GB";
                }
                
            }
        }
        public ExtendedTreeListView TreeListView
        {
            get { return mModelsTreelistView; }
        }
        /// <summary>
        /// Casts the combo index straight to the enum. The combo's item order (ByModel first,
        /// ByCategory second) must match the numeric values of TreeListViewType. Setting a new
        /// index raises SelectedIndexChanged, which runs OnViewSelectedIndexChanged.
        /// </summary>
        public TreeListViewType SelectedView
        {
            get  { return (TreeListViewType)mViewCombobox.SelectedIndex; }
            set { mViewCombobox.SelectedIndex = (int)value;}
        }
        
        public RemoveSelectModelsPage()
        {
            mName = "RemoveSelectModels";
            // Must run first, because every later step touches controls it creates.
            InitializeComponent();


            // The combo is still empty here, so AddViewChoices falls back to index 0.
            SetControlsTextInCurentLanguage();

            mNextPages.Add("OperationProgress", false);

            // Select modelView as default value
            mViewCombobox.SelectedIndex = 0;

            // These two handlers are the only path by which InstallSize and the Next button follow
            // the tree view.
            mModelsTreelistView.SelectedModelElementChanged += mModelsTreelistView_SelectionChanged;
            mModelsTreelistView.NewModelAttached += mModelsTreelistView_NewModelAttachedEvent;

            InitializeTreeListViewControls();
        }

        private void InitializeTreeListViewControls()
        {
            // CheckBox
            NodeCheckBox lNodeCheckBox = new NodeCheckBox();
            // The checkbox, state icon and name text box all share mModelColumn. They are added in
            // that order.
            lNodeCheckBox.ParentColumn = mModelColumn;
            lNodeCheckBox.EditEnabled = true;
            lNodeCheckBox.DataPropertyName = "IsSelected";
            lNodeCheckBox.ThreeState = false;

            mModelsTreelistView.NodeControls.Add(lNodeCheckBox);

            // StateIcon
            ExtendedNodeStateIcon lNodestate = new ExtendedNodeStateIcon();
            lNodestate.ParentColumn = mModelColumn;
            mModelsTreelistView.NodeControls.Add(lNodestate);

            // Model
            ExtendedNodeTextBox lModelNameTextBox = new ExtendedNodeTextBox();
            lModelNameTextBox.ParentColumn = mModelColumn;
            lModelNameTextBox.EditEnabled = false;
            lModelNameTextBox.DataPropertyName = "Name";
            // Every text box reads the same IsActive and State properties from each node, so all
            // columns of a row are styled from one source.
            lModelNameTextBox.StatePropertyName = "IsActive";
            lModelNameTextBox.StatusPropertyName = "State";
            mModelsTreelistView.NodeControls.Add(lModelNameTextBox);

            // Supplier
            ExtendedNodeTextBox lModelSupplierTextBox = new ExtendedNodeTextBox();
            lModelSupplierTextBox.ParentColumn = mSuppliersColumn;
            lModelSupplierTextBox.EditEnabled = false;
            lModelSupplierTextBox.DataPropertyName = "Suppliers";
            lModelSupplierTextBox.StatePropertyName = "IsActive";
            lModelSupplierTextBox.StatusPropertyName = "State";
            mModelsTreelistView.NodeControls.Add(lModelSupplierTextBox);

            // Language
            ExtendedNodeTextBox lModelLanguageTextBox = new ExtendedNodeTextBox();
            lModelLanguageTextBox.ParentColumn = mLanguageColumn;
            lModelLanguageTextBox.EditEnabled = false;
            lModelLanguageTextBox.DataPropertyName = "Languages";
            lModelLanguageTextBox.StatePropertyName = "IsActive";
            lModelLanguageTextBox.StatusPropertyName = "State";
            mModelsTreelistView.NodeControls.Add(lModelLanguageTextBox);

            // Description
            ExtendedNodeTextBox lModelDescriptionTextBox = new ExtendedNodeTextBox();
            lModelDescriptionTextBox.ParentColumn = mDescriptionColumn;
            lModelDescriptionTextBox.EditEnabled = false;
            lModelDescriptionTextBox.DataPropertyName = "Description";
            lModelDescriptionTextBox.StatePropertyName = "IsActive";
            lModelDescriptionTextBox.StatusPropertyName = "State";
            mModelsTreelistView.NodeControls.Add(lModelDescriptionTextBox);

            // Use Columns
            mModelsTreelistView.UseColumns = true;

            // Show node tooltips
            mModelsTreelistView.ShowNodeToolTips = true;
        }

        /// <summary>
        /// Also called from ChangeLanguage. AddViewChoices rebuilds the combo items in the new
        /// language but keeps the current selection.
        /// </summary>
        private void SetControlsTextInCurentLanguage()
        {
            AddViewChoices();
            mInstallSizeValueLabel.Text = LanguageResources.GetString("Size");
            mInstallSizeDescription.Text = LanguageResources.GetString("SelectedModelsSize");
            mViewDescriptionLabel.Text = LanguageResources.GetString("ViewBy");
            
            mDescriptionColumn.Text = LanguageResources.GetString("DescriptionColumn");
            mLanguageColumn.Text = LanguageResources.GetString("LanguageColumn");
            mModelColumn.Text = LanguageResources.GetString("ModelColumn");
            mSuppliersColumn.Text = LanguageResources.GetString("Supplier"); 
            mRemoveDataModelsLabel.Text = LanguageResources.GetString("RemoveSelectDataModelsPageMainText");
            mRemoveDataModelsDescriptionLabel.Text = LanguageResources.GetString("RemoveSelectDatamodelsPageMainDescription");
            // Stored in mNextText for the base page, so the Next button is labelled with the
            // localized "&Remove" text.
            mNextText = LanguageResources.GetString("&Remove");

        }

        public override void ChangeLanguage()
        {
            SetControlsTextInCurentLanguage();
            base.ChangeLanguage();
        }
        /// <summary>
        /// Reading Next sets the view flag, so the next ViewChanged read returns true.
        /// </summary>
        public override string Next
        {
            get 
            {
                mViewChanged = true;
                return "OperationProgress";
            }
        }
        
        #region Public Methods

        /// <summary>
        /// Resets the page to an empty selection before the base page runs. The size shows "0.00
        /// KB", Next is disabled and the view flag is cleared.
        /// </summary>
        public override void EnterPage(string previous)
        {
            InstallSize = 0;
            mNextEnabled = false;
            mViewChanged = false;
            base.EnterPage(previous);
        }

        #endregion

        #region Private Methods

        private void AddViewChoices()
        {
            // Captured before Clear, because clearing the items drops the selection to -1.
            int lSelectedIndex = mViewCombobox.SelectedIndex;
            mViewCombobox.Items.Clear();
            mViewCombobox.Items.Add(LanguageResources.GetString("ByModel"));
            mViewCombobox.Items.Add(LanguageResources.GetString("ByCategory"));
            //Restore selected index
            if (lSelectedIndex > -1 && lSelectedIndex < mViewCombobox.Items.Count)
                mViewCombobox.SelectedIndex = lSelectedIndex;
            else
                mViewCombobox.SelectedIndex = 0;
        }

        /// <summary>
        /// Sets the flag before raising the page-changed event, so listeners that read ViewChanged
        /// see true once. The wait cursor covers the handling of that event.
        /// </summary>
        private void OnViewSelectedIndexChanged(object sender, EventArgs e)
        {
            Cursor = Cursors.WaitCursor;
            mViewChanged = true;
            SendPageChangedEvent();
            Cursor = Cursors.Default;

        }

        /// <summary>
        /// Handles the EventHandler raised when a new model has been read.
        /// </summary>
        void mModelsTreelistView_NewModelAttachedEvent(object sender, EventArgs e)
        {
            // A newly attached model starts with nothing ticked. Next is disabled here without
            // sending a page-changed event.
            InstallSize = 0;
            mNextEnabled = false;
        }

        /// <summary>
        /// Handles the SelectionChangedEvent raised when the modelelements selected changed.
        /// Selectionsize: contain the size of all datamodel selected aboce.
        /// </summary>
        void mModelsTreelistView_SelectionChanged(object sender, SelectionSizeChangedEventsArgs e)
        {
            // Next is enabled only for a positive size. The event is sent only when the enabled
            // state flips. For example, going from 0 to 2048 bytes enables Next and sends the
            // event. Going from 2048 to 4096 bytes sends nothing.
            InstallSize = e.Size;
            bool oldNextEnabled = mNextEnabled;
            mNextEnabled = (InstallSize > 0);
            if (oldNextEnabled != mNextEnabled)
            {
                SendPageChangedEvent();
            }


        }
        #endregion

        #region Component Designer generated code

        /// <summary>
        /// The components container owns the ImageList and ToolTip created with it, so disposing it
        /// releases both.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays the page out in a 5-column, 7-row table. The outer columns are 20-pixel margins.
        /// The tree view sits in the 100%-height row 4, so it takes all spare vertical space.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(RemoveSelectModelsPage));
            this.mRemoveDataModelsDescriptionLabel = new Label();
            this.mRemoveDataModelsLabel = new Label();
            this.mModelsTreelistView = new ExtendedTreeListView();
            this.mModelColumn = new TreeColumn();
            this.mSuppliersColumn = new TreeColumn();
            this.mLanguageColumn = new TreeColumn();
            this.mDescriptionColumn = new TreeColumn();
            this.mStateIcons = new ImageList(this.components);
            this.mViewDescriptionLabel = new Label();
            this.mViewCombobox = new ComboBox();
            this.mInstallSizeDescription = new Label();
            this.mInstallSizeValueLabel = new Label();
            this.tableLayoutPanel1 = new TableLayoutPanel();
            this.mTooltip = new ToolTip(this.components);
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // mRemoveDataModelsDescriptionLabel
            // 
            this.mRemoveDataModelsDescriptionLabel.AutoEllipsis = true;
            this.mRemoveDataModelsDescriptionLabel.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.mRemoveDataModelsDescriptionLabel, 3);
            this.mRemoveDataModelsDescriptionLabel.Dock = DockStyle.Fill;
            this.mRemoveDataModelsDescriptionLabel.Font = new Font("Tahoma", 9.75F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
            this.mRemoveDataModelsDescriptionLabel.Location = new Point(23, 23);
            this.mRemoveDataModelsDescriptionLabel.Name = "mRemoveDataModelsDescriptionLabel";
            this.mRemoveDataModelsDescriptionLabel.Size = new Size(808, 16);
            this.mRemoveDataModelsDescriptionLabel.TabIndex = 21;
            this.mRemoveDataModelsDescriptionLabel.Text = "Please select data models to remove and click 'Next'.";
            // 
            // mRemoveDataModelsLabel
            // 
            this.mRemoveDataModelsLabel.AutoEllipsis = true;
            this.mRemoveDataModelsLabel.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.mRemoveDataModelsLabel, 3);
            this.mRemoveDataModelsLabel.Dock = DockStyle.Fill;
            this.mRemoveDataModelsLabel.Font = new Font("Tahoma", 14.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(238)));
            this.mRemoveDataModelsLabel.Location = new Point(23, 0);
            this.mRemoveDataModelsLabel.Name = "mRemoveDataModelsLabel";
            this.mRemoveDataModelsLabel.Size = new Size(808, 23);
            this.mRemoveDataModelsLabel.TabIndex = 20;
            this.mRemoveDataModelsLabel.Text = "Remove Data Models - Select Models";
            this.mRemoveDataModelsLabel.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // mModelsTreelistView
            // 
            this.mModelsTreelistView.Columns.Add(this.mModelColumn);
            this.mModelsTreelistView.Columns.Add(this.mSuppliersColumn);
            this.mModelsTreelistView.Columns.Add(this.mLanguageColumn);
            this.mModelsTreelistView.Columns.Add(this.mDescriptionColumn);
            this.tableLayoutPanel1.SetColumnSpan(this.mModelsTreelistView, 3);
            this.mModelsTreelistView.Dock = DockStyle.Fill;
            this.mModelsTreelistView.FullRowSelect = true;
            this.mModelsTreelistView.GridLineStyle = GridLineStyle.HorizontalAndVertical;
            this.mModelsTreelistView.HideSelection = false;
            this.mModelsTreelistView.Location = new Point(23, 76);
            this.mModelsTreelistView.Name = "mModelsTreelistView";
            this.mModelsTreelistView.ShowPlusMinus = true;
            this.mModelsTreelistView.Size = new Size(808, 196);
            this.mModelsTreelistView.TabIndex = 22;
            this.mModelsTreelistView.ToogleNodeOnMouseDoubleClick = true;
            this.mModelsTreelistView.ShowNodeToolTips = true;
            // 
            // mModelColumn
            // 
            this.mModelColumn.Text = "Model";
            this.mModelColumn.SortOrder = SortOrder.None;
            this.mSuppliersColumn.Sortable = false;
            this.mModelColumn.Width = 195;
            this.mModelColumn.MinColumnWidth = 195;
            // 
            // mSuppliersColumn
            // 
            this.mSuppliersColumn.Text = "Suppliers";
            this.mSuppliersColumn.SortOrder = SortOrder.None;
            this.mSuppliersColumn.Sortable = false;
            this.mSuppliersColumn.Width = 70;
            this.mSuppliersColumn.MinColumnWidth = 70;
            this.mSuppliersColumn.IsVisible = false;
            // 
            // mLanguageColumn
            // 
            this.mLanguageColumn.Text = "Languages";
            this.mLanguageColumn.SortOrder = SortOrder.None;
            this.mLanguageColumn.Sortable = false;
            this.mLanguageColumn.Width = 70;
            this.mLanguageColumn.MinColumnWidth = 70;
            // 
            // mDescriptionColumn
            // 
            this.mDescriptionColumn.Text = "Description";
            this.mDescriptionColumn.SortOrder = SortOrder.None;
            this.mDescriptionColumn.Sortable = false;
            this.mDescriptionColumn.Width = 325;
            this.mDescriptionColumn.MinColumnWidth = 325;
            // 
            // mStateIcons
            // 
            this.mStateIcons.ImageStream = ((ImageListStreamer)(resources.GetObject("mStateIcons.ImageStream")));
            this.mStateIcons.TransparentColor = Color.Transparent;
            this.mStateIcons.Images.SetKeyName(0, "FolderClosed.png");
            this.mStateIcons.Images.SetKeyName(1, "FolderOpen.png");
            this.mStateIcons.Images.SetKeyName(2, "DocumentHS.png");
            this.mStateIcons.Images.SetKeyName(3, "HTMLPageHS.png");
            // 
            // mViewDescriptionLabel
            // 
            this.mViewDescriptionLabel.AutoSize = true;
            this.mViewDescriptionLabel.Dock = DockStyle.Fill;
            this.mViewDescriptionLabel.Font = new Font("Tahoma", 9F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
            this.mViewDescriptionLabel.Location = new Point(23, 46);
            this.mViewDescriptionLabel.Name = "mViewDescriptionLabel";
            this.mViewDescriptionLabel.Size = new Size(38, 27);
            this.mViewDescriptionLabel.TabIndex = 24;
            this.mViewDescriptionLabel.Text = "View:";
            this.mViewDescriptionLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mViewCombobox
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.mViewCombobox, 2);
            this.mViewCombobox.DropDownStyle = ComboBoxStyle.DropDownList;
            this.mViewCombobox.FormattingEnabled = true;
            this.mViewCombobox.Location = new Point(67, 49);
            this.mViewCombobox.Name = "mViewCombobox";
            this.mViewCombobox.Size = new Size(145, 21);
            this.mViewCombobox.TabIndex = 23;
            this.mViewCombobox.SelectedIndexChanged += new EventHandler(this.OnViewSelectedIndexChanged);
            // 
            // mInstallSizeDescription
            // 
            this.mInstallSizeDescription.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.mInstallSizeDescription, 2);
            this.mInstallSizeDescription.Dock = DockStyle.Fill;
            this.mInstallSizeDescription.Font = new Font("Tahoma", 9F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
            this.mInstallSizeDescription.Location = new Point(23, 275);
            this.mInstallSizeDescription.Name = "mInstallSizeDescription";
            this.mInstallSizeDescription.Size = new Size(154, 14);
            this.mInstallSizeDescription.TabIndex = 25;
            this.mInstallSizeDescription.Text = "Selected models size:";
            this.mInstallSizeDescription.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mInstallSizeValueLabel
            // 
            this.mInstallSizeValueLabel.AutoSize = true;
            this.mInstallSizeValueLabel.Dock = DockStyle.Fill;
            this.mInstallSizeValueLabel.Font = new Font("Tahoma", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(238)));
            this.mInstallSizeValueLabel.Location = new Point(183, 275);
            this.mInstallSizeValueLabel.Name = "mInstallSizeValueLabel";
            this.mInstallSizeValueLabel.Size = new Size(648, 14);
            this.mInstallSizeValueLabel.TabIndex = 26;
            this.mInstallSizeValueLabel.Text = "size";
            this.mInstallSizeValueLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 5;
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Controls.Add(this.mRemoveDataModelsLabel, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.mInstallSizeValueLabel, 3, 5);
            this.tableLayoutPanel1.Controls.Add(this.mRemoveDataModelsDescriptionLabel, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.mModelsTreelistView, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.mViewCombobox, 2, 3);
            this.tableLayoutPanel1.Controls.Add(this.mViewDescriptionLabel, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.mInstallSizeDescription, 1, 5);
            this.tableLayoutPanel1.Dock = DockStyle.Fill;
            this.tableLayoutPanel1.Location = new Point(0, 131);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 7;
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 7F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Size = new Size(854, 309);
            this.tableLayoutPanel1.TabIndex = 27;
            // 
            // RemoveSelectModelsPage
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.CancelEnabled = true;
            this.CancelVisible = true;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "RemoveSelectModelsPage";
            this.NextVisible = true;
            this.Padding = new Padding(0, 131, 0, 0);
            this.PreviousEnabled = true;
            this.Size = new Size(854, 440);
            this.Controls.SetChildIndex(this.tableLayoutPanel1, 0);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
