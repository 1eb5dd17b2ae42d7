/*
 * A wizard page where the user ticks data models in a tree list view, sees their combined size,
 * and moves on only when there is enough free space. The tree raises a selection event that
 * carries a byte total. The InstallSize setter turns that total into a label and tooltip, and the
 * handler then enables or disables Next and Save Template. Changing the view combo box sets a
 * dirty flag that ViewChanged reads and clears. EnterPage resets the size, collection and flag.
 * The Next getter runs the free-space check before naming the following page.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Windows.Forms;
using Melrovex.Globalization;
using Melrovex.TLV.Tree;
using Melrovex.TLV.Tree.NodeControls;
using TORVATRA.Driver.DriverControl;
using TORVATRA.Helpers;
using TORVATRA.TLV.ExtendedControls;
using TreeColumn = Melrovex.TLV.Tree.TreeColumn;

namespace TORVATRA.Wizard.Pages.AddRemove
{
    /// <summary>
    /// The debugger shows the raw byte count, not the formatted label text.
    /// </summary>
    [DebuggerDisplay("Install Size = {mInstallSize}")]
    public class AddSelectModelsPage : TORVATRAPageBase
    {
        /// <summary>
        ///     Size of one Kb
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private const long KB = 1024;

        /// <summary>
        ///     size of one Mb
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private const long MB = KB * 1024;

        /// <summary>
        ///     size of one Gb
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private const long GB = MB * 1024;

        /// <summary>
        ///     Size of the selected models in bytes
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private long mInstallSize;

        /// <summary>
        ///     Selected views changed
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool mViewChanged;

        /// <summary>
        /// Model files collection smart collection instance
        /// </summary>
        ModelFilesSmartCollection mModelFilesSmartCollection = new ModelFilesSmartCollection();

        /// <summary>
        ///     Constructor
        /// </summary>
        public AddSelectModelsPage()
        {
            mName = "AddSelectModels";

            // Must run first, because every control used below is created here.
            InitializeComponent();

            //load text from resource  current language
            SetControlsTextInCurentLanguage();

            // Registers the only page name the Next getter can return.
            mNextPages.Add("OperationProgress", false);

            AddViewChoices();

            mViewCombobox.SelectedIndex = 0;

            // This event carries the byte total of all checked elements in the tree, which drives
            // InstallSize and the button states.
            mModelsTreelistView.SelectedModelElementChanged += mModelsTreelistView_SelectionChanged;
            mModelsTreelistView.NewModelAttached += mModelsTreelistView_NewModelAttached;

            // Must follow InitializeComponent, because the node controls attach to columns created
            // there.
            InitializeTreeListViewControls();
        }

        /// <summary>
        ///     Size of the selected models in bytes
        /// </summary>
        internal long InstallSize
        {
            get { return mInstallSize; }
            // Stores the raw bytes and rewrites the label in the largest unit that fits. For
            // example, 1,572,864 is above MB and not above GB, so it shows "1.50 MB". Exactly
            // 1,048,576 falls in the KB branch and shows "1,024.00 KB". Number separators follow
            // the current culture.
            set
            {
                mInstallSize = value;

                // Dividing as a double keeps the fraction that long division would drop.
                double installSize = value;

                if (value < 0)
                {
                    mInstallSizeValueLabel.Text = LanguageResources.GetString("SizeLessThanZero");
                }
                else if (value <= MB)
                {
                    installSize /= KB;
                    mInstallSizeValueLabel.Text = string.Format("{0:N2} KB", installSize);
                }
                else if (value > MB && value <= GB)
                {
                    installSize /= MB;
                    mInstallSizeValueLabel.Text = string.Format("{0:N2} MB", installSize);
                }
                else
                {
                    installSize /= GB;
                    mInstallSizeValueLabel.Text = string.Format("{0:N2} GB", installSize);
                }

                // The tooltip gives the exact byte count, but only for positive sizes. Zero and
                // negative values clear it.
                mToolTip.SetToolTip(mInstallSizeValueLabel, value > 0 ? string.Format("{0} B", mInstallSize) : string.Empty);
            }
        }


        /// <summary>
        ///     Tree view
        /// </summary>
        public ExtendedTreeListView TreeListView
        {
            get { return mModelsTreelistView; }
        }

        /// <summary>
        ///     Selected views changed
        /// </summary>
        public bool ViewChanged
        {
            // A read-and-clear flag: the first read after a change returns true, and later reads
            // return false until it is set again.
            get
            {
                var changed = mViewChanged;
                //not thread-safe
                mViewChanged = false;
                return changed;
            }

            set { mViewChanged = value; }
        }

        /// <summary>
        ///     Selected view
        /// </summary>
        public TreeListViewType SelectedView
        {
            // The enum values must follow the item order built in AddViewChoices: index 0 is by
            // model, index 1 is by category.
            get { return (TreeListViewType) mViewCombobox.SelectedIndex; }
            set { mViewCombobox.SelectedIndex = (int) value; }
        }

        /// <summary>
        ///     Properly propagates the next page to navigation.
        /// </summary>
        public override string Next
        {
            // Clears the view flag, then checks free space for an install of mInstallSize bytes.
            // If the check fails, it returns an empty string instead of a page name.
            get
            {
                //reset
                mViewChanged = false;

                // flag that check left free size
                bool isFreeValueCorrect = CheckFreeSpaceHelper.Instance.CheckFreeSize(mInstallSize, MVP.TORVATRAWizardPresenter.TORVATRAOperation.Install, true);

                // if left size is correct - return "next page"
                return isFreeValueCorrect ? "OperationProgress" : string.Empty;
            }
        }

        /// <summary>
        ///     Initialize tree view controls
        /// </summary>
        private void InitializeTreeListViewControls()
        {
            // The check box is the only editable control in a row. It is bound two-state to
            // IsSelected in the model column.
            var modelCheck = new NodeCheckBox();
            modelCheck.ParentColumn = mModelColumn;
            modelCheck.EditEnabled = true;
            modelCheck.DataPropertyName = "IsSelected";
            modelCheck.ThreeState = false;
            mModelsTreelistView.NodeControls.Add(modelCheck);

            var modelIcon = new ExtendedNodeStateIcon();
            modelIcon.ParentColumn = mModelColumn;
            mModelsTreelistView.NodeControls.Add(modelIcon);

            // Each text column binds the same IsActive, State and CannotInstallMessage properties,
            // so all cells of a row share one active and status rendering. Only the bound data
            // property differs between columns.
            var nodeTextBoxModel = new ExtendedNodeTextBox();
            nodeTextBoxModel.ParentColumn = mModelColumn;
            nodeTextBoxModel.EditEnabled = false;
            nodeTextBoxModel.DataPropertyName = "Name";
            nodeTextBoxModel.StatePropertyName = "IsActive";
            nodeTextBoxModel.StatusPropertyName = "State";
            nodeTextBoxModel.CannotInstalledMessageName = "CannotInstallMessage";
            mModelsTreelistView.NodeControls.Add(nodeTextBoxModel);

            // Bound even though the designer hides the suppliers column.
            var supplierprop = new ExtendedNodeTextBox();
            supplierprop.ParentColumn = mSuppliersColumn;
            supplierprop.EditEnabled = false;
            supplierprop.DataPropertyName = "Suppliers";
            supplierprop.StatePropertyName = "IsActive";
            supplierprop.StatusPropertyName = "State";
            supplierprop.CannotInstalledMessageName = "CannotInstallMessage";
            mModelsTreelistView.NodeControls.Add(supplierprop);

            var langProp = new ExtendedNodeTextBox();
            langProp.ParentColumn = mLanguageColumn;
            langProp.EditEnabled = false;
            langProp.DataPropertyName = "Languages";
            langProp.StatePropertyName = "IsActive";
            langProp.StatusPropertyName = "State";
            langProp.CannotInstalledMessageName = "CannotInstallMessage";
            mModelsTreelistView.NodeControls.Add(langProp);

            var nodeTextBoxDescription = new ExtendedNodeTextBox();
            nodeTextBoxDescription.ParentColumn = mDescriptionColumn;
            nodeTextBoxDescription.EditEnabled = false;
            nodeTextBoxDescription.DataPropertyName = "Description";
            nodeTextBoxDescription.StatePropertyName = "IsActive";
            nodeTextBoxDescription.StatusPropertyName = "State";
            nodeTextBoxDescription.CannotInstalledMessageName = "CannotInstallMessage";
            mModelsTreelistView.NodeControls.Add(nodeTextBoxDescription);

            mModelsTreelistView.UseColumns = true;
            mModelsTreelistView.ShowNodeToolTips = true;
        }

        /// <summary>
        ///     Updates texts based on current language.
        /// </summary>
        private void SetControlsTextInCurentLanguage()
        {
            // Rebuilds the combo box items in the new language and keeps the current view index.
            AddViewChoices();

            mViewDescriptionLabel.Text = LanguageResources.GetString("ViewBy");

            mDescriptionColumn.Text = LanguageResources.GetString("DescriptionColumn");
            mLanguageColumn.Text = LanguageResources.GetString("LanguageColumn");
            mModelColumn.Text = LanguageResources.GetString("ModelColumn");
            mSuppliersColumn.Text = LanguageResources.GetString("Supplier");

            mInstallSizeDescription.Text = LanguageResources.GetString("SelectedModelsSize");
            mInstallSizeValueLabel.Text = LanguageResources.GetString("Size");

            mAddDataModelsLabel.Text = LanguageResources.GetString("SelectModelsMainText");
            mAddDataModelsDescriptionLabel.Text = LanguageResources.GetString("SelectModelsMainDescription");
            // Sets the caption used for the Next button on this page.
            mNextText = LanguageResources.GetString("Install");
        }

        /// <summary>
        ///     Change language
        /// </summary>
        public override void ChangeLanguage()
        {
            // The finally block lets the base page update its own texts even if this page's update
            // throws.
            try
            {
                SetControlsTextInCurentLanguage();
            }
            finally
            {
                base.ChangeLanguage();
            }
        }

        /// <summary>
        ///     Enter Page
        /// </summary>
        /// <param name="previous">Previous page</param>
        public override void EnterPage(string previous)
        {
            // Each entry starts from an empty selection. Setting InstallSize to 0 shows "0.00 KB"
            // and clears the tooltip.
            mModelFilesSmartCollection.Clear();
            InstallSize = 0;
            // Makes the first ViewChanged read after entering return true, so the tree gets filled
            // for the current view.
            mViewChanged = true;
            base.EnterPage(previous);
        }

        /// <summary>
        ///     Add view choices
        /// </summary>
        private void AddViewChoices()
        {
            // The index is saved before clearing, because clearing the items loses the selection.
            var tmpIndex = mViewCombobox.SelectedIndex;

            mViewCombobox.Items.Clear();

            mViewCombobox.Items.Add(LanguageResources.GetString("ByModel"));
            mViewCombobox.Items.Add(LanguageResources.GetString("ByCategory"));

            // On the first call from the constructor the index is -1, so the first view is chosen.
            // Later calls restore the earlier choice.
            if (tmpIndex > -1 && tmpIndex < mViewCombobox.Items.Count)
            {
                mViewCombobox.SelectedIndex = tmpIndex;
            }
            else
            {
                mViewCombobox.SelectedIndex = 0;
            }
        }

        /// <summary>
        ///     Selected view changed
        /// </summary>
        private void OnSelectedViewChanged(object sender, EventArgs e)
        {
            // SendPageChangedEvent runs synchronously, so the wait cursor shows while the host
            // handles it.
            Cursor = Cursors.WaitCursor;
            mViewChanged = true;
            SendPageChangedEvent();
            Cursor = Cursors.Default;
        }

        /// <summary>
        ///     On Mouse enter
        /// </summary>
        private void OnControlEnter(object sender, EventArgs e)
        {
            // When the page gains focus, the host is asked to refresh its state.
            Cursor = Cursors.WaitCursor;
            SendPageChangedEvent();
            Cursor = Cursors.Default;
        }

        /// <summary>
        ///     Model view selection changed
        /// </summary>
        private void mModelsTreelistView_SelectionChanged(object sender, TORVATRA.TLV.Models.SelectionSizeChangedEventsArgs e)
        {
            // calculate size of all selected elements in whole tree
            InstallSize = e.Size;
            // store state of Next property before
            var nextEnabled = mNextEnabled;
            // if selected elements are not empty - enable next button value
            mNextEnabled = InstallSize > 0;
            // Save Template follows the same rule as Next. The event below fires only when Next's
            // enabled state flips. For example, going from 0 to 2 KB notifies the host, but going
            // from 2 KB to 4 KB does not.
            mSaveTemplateEnabled = InstallSize > 0;

            //check if the state of mNextEnabled has observed a change
            if (nextEnabled != mNextEnabled)
            {
                //then notify hosting page that NextEnabled button state changed
                SendPageChangedEvent();
            }
        }

        /// <summary>
        ///     Model collection has been replaced
        /// </summary>
        private void mModelsTreelistView_NewModelAttached(object sender, EventArgs e)
        {
            // A replaced model collection starts with nothing selected, so both buttons are
            // disabled and the size resets. No page-changed event is sent here.
            InstallSize = 0;
            mNextEnabled = false;
            mSaveTemplateEnabled = false;
        }

        #region Generated

        /// <summary>
        ///     Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">
        ///     true if managed resources should be disposed; otherwise, false.
        /// </param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                // Disposes the components container, which owns the image list and the tooltip.
                components.Dispose();
            }
            base.Dispose(disposing);
        }


        /// <summary>
        /// Holds the image list and tooltip, so one Dispose call releases both.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label mAddDataModelsDescriptionLabel;
        private System.Windows.Forms.Label mAddDataModelsLabel;
        private System.Windows.Forms.ImageList mStateIcons;
        private System.Windows.Forms.Label mInstallSizeValueLabel;
        private System.Windows.Forms.Label mInstallSizeDescription;
        private TORVATRA.TLV.ExtendedControls.ExtendedTreeListView mModelsTreelistView;
        private Melrovex.TLV.Tree.TreeColumn mModelColumn;
        private Melrovex.TLV.Tree.TreeColumn mLanguageColumn;
        private Melrovex.TLV.Tree.TreeColumn mDescriptionColumn;
        private Melrovex.TLV.Tree.TreeColumn mSuppliersColumn;
        private System.Windows.Forms.Label mViewDescriptionLabel;
        private System.Windows.Forms.ComboBox mViewCombobox;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.ToolTip mToolTip;

        /// <summary>
        /// Lays the page out in a five-column table with 20 px side margins. The tree sits in row
        /// 4, which takes all spare height, and the size label and value sit in row 5. The combo
        /// box's SelectedIndexChanged event and the page's Enter event are wired to the handlers
        /// above.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AddSelectModelsPage));
            this.mAddDataModelsDescriptionLabel = new System.Windows.Forms.Label();
            this.mAddDataModelsLabel = new System.Windows.Forms.Label();
            this.mStateIcons = new System.Windows.Forms.ImageList(this.components);
            this.mInstallSizeValueLabel = new System.Windows.Forms.Label();
            this.mInstallSizeDescription = new System.Windows.Forms.Label();
            this.mModelsTreelistView = new TORVATRA.TLV.ExtendedControls.ExtendedTreeListView();
            this.mModelColumn = new Melrovex.TLV.Tree.TreeColumn();
            this.mSuppliersColumn = new Melrovex.TLV.Tree.TreeColumn();
            this.mLanguageColumn = new Melrovex.TLV.Tree.TreeColumn();
            this.mDescriptionColumn = new Melrovex.TLV.Tree.TreeColumn();
            this.mViewDescriptionLabel = new System.Windows.Forms.Label();
            this.mViewCombobox = new System.Windows.Forms.ComboBox();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.mToolTip = new System.Windows.Forms.ToolTip(this.components);
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // mAddDataModelsDescriptionLabel
            // 
            this.mAddDataModelsDescriptionLabel.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.mAddDataModelsDescriptionLabel, 3);
            this.mAddDataModelsDescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mAddDataModelsDescriptionLabel.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mAddDataModelsDescriptionLabel.Location = new System.Drawing.Point(23, 23);
            this.mAddDataModelsDescriptionLabel.Name = "mAddDataModelsDescriptionLabel";
            this.mAddDataModelsDescriptionLabel.Size = new System.Drawing.Size(808, 16);
            this.mAddDataModelsDescriptionLabel.TabIndex = 16;
            this.mAddDataModelsDescriptionLabel.Text = "Please select data models to install. Data models will be installed after clickin" +
    "g \'Next\'.";
            // 
            // mAddDataModelsLabel
            // 
            this.mAddDataModelsLabel.AutoEllipsis = true;
            this.mAddDataModelsLabel.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.mAddDataModelsLabel, 3);
            this.mAddDataModelsLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mAddDataModelsLabel.Font = new System.Drawing.Font("Tahoma", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mAddDataModelsLabel.Location = new System.Drawing.Point(23, 0);
            this.mAddDataModelsLabel.Name = "mAddDataModelsLabel";
            this.mAddDataModelsLabel.Size = new System.Drawing.Size(808, 23);
            this.mAddDataModelsLabel.TabIndex = 15;
            this.mAddDataModelsLabel.Text = "Add Data Models - Select Models";
            this.mAddDataModelsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // mStateIcons
            // 
            this.mStateIcons.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("mStateIcons.ImageStream")));
            this.mStateIcons.TransparentColor = System.Drawing.Color.Transparent;
            this.mStateIcons.Images.SetKeyName(0, "FolderClosed.png");
            this.mStateIcons.Images.SetKeyName(1, "FolderOpen.png");
            this.mStateIcons.Images.SetKeyName(2, "DocumentHS.png");
            this.mStateIcons.Images.SetKeyName(3, "HTMLPageHS.png");
            // 
            // mInstallSizeValueLabel
            // 
            this.mInstallSizeValueLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mInstallSizeValueLabel.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mInstallSizeValueLabel.Location = new System.Drawing.Point(153, 266);
            this.mInstallSizeValueLabel.Name = "mInstallSizeValueLabel";
            this.mInstallSizeValueLabel.Size = new System.Drawing.Size(678, 20);
            this.mInstallSizeValueLabel.TabIndex = 31;
            this.mInstallSizeValueLabel.Text = "size";
            this.mInstallSizeValueLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mInstallSizeDescription
            // 
            this.mInstallSizeDescription.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.mInstallSizeDescription, 2);
            this.mInstallSizeDescription.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mInstallSizeDescription.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mInstallSizeDescription.Location = new System.Drawing.Point(23, 266);
            this.mInstallSizeDescription.Name = "mInstallSizeDescription";
            this.mInstallSizeDescription.Size = new System.Drawing.Size(124, 20);
            this.mInstallSizeDescription.TabIndex = 30;
            this.mInstallSizeDescription.Text = "Selected models size:";
            this.mInstallSizeDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mModelsTreelistView
            // 
            this.mModelsTreelistView.Columns.Add(this.mModelColumn);
            this.mModelsTreelistView.Columns.Add(this.mSuppliersColumn);
            this.mModelsTreelistView.Columns.Add(this.mLanguageColumn);
            this.mModelsTreelistView.Columns.Add(this.mDescriptionColumn);
            this.tableLayoutPanel1.SetColumnSpan(this.mModelsTreelistView, 3);
            this.mModelsTreelistView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mModelsTreelistView.FullRowSelect = true;
            this.mModelsTreelistView.GridLineStyle = ((Melrovex.TLV.Tree.GridLineStyle)((Melrovex.TLV.Tree.GridLineStyle.Horizontal | Melrovex.TLV.Tree.GridLineStyle.Vertical)));
            this.mModelsTreelistView.HideSelection = false;
            this.mModelsTreelistView.Location = new System.Drawing.Point(23, 73);
            this.mModelsTreelistView.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.mModelsTreelistView.Name = "mModelsTreelistView";
            this.mModelsTreelistView.ShowPlusMinus = true;
            this.mModelsTreelistView.Size = new System.Drawing.Size(808, 191);
            this.mModelsTreelistView.ToogleNodeOnMouseDoubleClick = true;
            this.mModelsTreelistView.ShowNodeToolTips = true;
            this.mModelsTreelistView.TabIndex = 27;
            // 
            // mModelColumn
            // 
            this.mModelColumn.Text = "Model";
            this.mModelColumn.SortOrder = System.Windows.Forms.SortOrder.None;
            this.mSuppliersColumn.Sortable = false;
            this.mModelColumn.Width = 195;
            this.mModelColumn.MinColumnWidth = 195;
            // 
            // mSuppliersColumn
            // 
            this.mSuppliersColumn.Text = "Suppliers";
            this.mSuppliersColumn.SortOrder = System.Windows.Forms.SortOrder.None;
            this.mSuppliersColumn.Sortable = false;
            this.mSuppliersColumn.Width = 70;
            this.mSuppliersColumn.MinColumnWidth = 70;
            this.mSuppliersColumn.IsVisible = false;
            // 
            // mLanguageColumn
            // 
            this.mLanguageColumn.Text = "Languages";
            this.mLanguageColumn.SortOrder = System.Windows.Forms.SortOrder.None;
            this.mLanguageColumn.Sortable = false;
            this.mLanguageColumn.Width = 70;
            this.mLanguageColumn.MinColumnWidth = 70;
            // 
            // mDescriptionColumn
            // 
            this.mDescriptionColumn.Text = "Description";
            this.mDescriptionColumn.SortOrder = System.Windows.Forms.SortOrder.None;
            this.mDescriptionColumn.Sortable = false;
            this.mDescriptionColumn.Width = 325;
            this.mDescriptionColumn.MinColumnWidth = 325;
            // 
            // mViewDescriptionLabel
            // 
            this.mViewDescriptionLabel.AutoSize = true;
            this.mViewDescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mViewDescriptionLabel.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mViewDescriptionLabel.Location = new System.Drawing.Point(23, 46);
            this.mViewDescriptionLabel.Name = "mViewDescriptionLabel";
            this.mViewDescriptionLabel.Size = new System.Drawing.Size(38, 25);
            this.mViewDescriptionLabel.TabIndex = 29;
            this.mViewDescriptionLabel.Text = "View:";
            this.mViewDescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mViewCombobox
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.mViewCombobox, 2);
            this.mViewCombobox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.mViewCombobox.FormattingEnabled = true;
            this.mViewCombobox.Location = new System.Drawing.Point(67, 48);
            this.mViewCombobox.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.mViewCombobox.Name = "mViewCombobox";
            this.mViewCombobox.Size = new System.Drawing.Size(145, 21);
            this.mViewCombobox.TabIndex = 28;
            this.mViewCombobox.SelectedIndexChanged += new System.EventHandler(this.OnSelectedViewChanged);
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 5;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Controls.Add(this.mAddDataModelsLabel, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.mAddDataModelsDescriptionLabel, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.mModelsTreelistView, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.mViewDescriptionLabel, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.mInstallSizeDescription, 1, 5);
            this.tableLayoutPanel1.Controls.Add(this.mInstallSizeValueLabel, 3, 5);
            this.tableLayoutPanel1.Controls.Add(this.mViewCombobox, 2, 3);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 115);
            this.tableLayoutPanel1.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 7;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(854, 306);
            this.tableLayoutPanel1.TabIndex = 32;
            // 
            // AddSelectModelsPage
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelEnabled = true;
            this.CancelVisible = true;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "AddSelectModelsPage";
            this.NextVisible = true;
            this.Padding = new System.Windows.Forms.Padding(0, 115, 0, 0);
            this.PreviousEnabled = true;
            this.PreviousVisible = true;
            this.SaveTemplateVisible = true;
            this.Size = new System.Drawing.Size(854, 421);
            this.Enter += new System.EventHandler(this.OnControlEnter);
            this.Controls.SetChildIndex(this.tableLayoutPanel1, 0);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
