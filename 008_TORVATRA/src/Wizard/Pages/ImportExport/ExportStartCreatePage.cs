/*
 * Shows the export confirmation step of a wizard, listing candidate data models in a tree list
 * whose checkbox, name, supplier, language and description cells bind to model properties by name.
 * Selection events from the list update ExportSize and turn the Next button on or off, and a
 * page-changed event is raised only when that on/off state flips. Reading Next checks free space
 * for ExportSize at ExportFilePath and moves to OperationProgress only if the check passes.
 * mViewChanged is set on entry and on a successful Next, and reading ViewChanged clears it. The
 * constructor must build the designer controls before it localizes them or attaches node controls.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using Melrovex.Globalization;
using Melrovex.TLV.Tree;
using Melrovex.TLV.Tree.NodeControls;
using TORVATRA.Helpers;
using TORVATRA.MVP;
using TORVATRA.TLV.ExtendedControls;
using TORVATRA.TLV.Models;

namespace TORVATRA.Wizard.Pages.ImportExport
{
        /// <summary>
        /// Import export export start create page.
        /// </summary>
        public class ExportStartCreatePage : TORVATRAPageBase
        {
                #region members

                /// <summary>
                /// Latest selection size reported by the tree list. It is reset to zero on every
                /// EnterPage and passed to the free-space check in Next.
                /// </summary>
                private long mExportSize;
                /// <summary>
                /// One-shot flag behind ViewChanged: EnterPage and a successful Next set it, and
                /// reading ViewChanged clears it.
                /// </summary>
                private bool mViewChanged;
                private System.ComponentModel.IContainer components;
                private Label mExportSelectFileDescriptionLabel;
                private Label mExportSelectFileLabel;
                private Label mSelectedModelsDescriptionLabel;
                private TableLayoutPanel tableLayoutPanel1;
                private CheckBox mV32Compatible;
                private ExtendedTreeListView mSelectedModelsListView;
                private TreeColumn mModelColumn;
                private TreeColumn mSuppliersColumn;
                private TreeColumn mLanguageColumn;
                private TreeColumn mDescriptionColumn;
                private ImageList mStateIcons;

                #endregion

                #region properties

                /// <summary>
                /// Gets or sets the size of the export.
                /// </summary>
                /// <value>
                /// The size of the export.
                /// </value>
                public long ExportSize
                {
                        get
                        {
                                return mExportSize;
                        }

                        set
                        {
                                mExportSize = value;
                        }
                }

                /// <summary>
                /// Gets or sets the export file path.
                /// </summary>
                /// <value>
                /// The export file path.
                /// </value>
                public string ExportFilePath { get; set; }
                #endregion

                #region public methods

                /// <summary>
                /// TORVATRAPage's constructor.
                /// </summary>
                public ExportStartCreatePage()
                {
                        mName = "ExportStartCreate";

                        // Must run first: SetControlsTextInCurentLanguage and
                        // InitializeTreeListViewControls both dereference controls created here
                        // and would throw NullReferenceException if called earlier.
                        InitializeComponent();

                        SetControlsTextInCurentLanguage();

                        mNextPages.Add("OperationProgress", false);
                        // These subscriptions keep ExportSize and the Next button in step with
                        // what is checked in the list.
                        SelectedModels.SelectedModelElementChanged += new EventHandler<SelectionSizeChangedEventsArgs>(SelectedModels_SelectionChanged);
                        SelectedModels.NewModelAttached += new EventHandler<EventArgs>(SelectedModels_NewModelAttachedToTreeListView);

                        InitializeTreeListViewControls();

                        // Next starts disabled until a selection event reports a size above zero.
                        mNextEnabled = false;
                }

                /// <summary>
                /// Builds the cell controls for the list. The checkbox, state icon and name box all
                /// sit in the Model column. Each control reads its value from the node property
                /// named in DataPropertyName, and each text box also names IsActive as its
                /// StatePropertyName.
                /// </summary>
                private void InitializeTreeListViewControls()
                {
                        // The checkbox is editable and two-state and bound to IsSelected, so a
                        // click writes true or false back to the model; the other cells are
                        // read-only.
                        NodeCheckBox nodeCheckBox = new NodeCheckBox();
                        nodeCheckBox.ParentColumn = mModelColumn;
                        nodeCheckBox.EditEnabled = true;
                        nodeCheckBox.DataPropertyName = "IsSelected";
                        nodeCheckBox.ThreeState = false;

                        SelectedModels.NodeControls.Add(nodeCheckBox);

                        ExtendedNodeStateIcon exNodeStateIcon = new ExtendedNodeStateIcon();
                        exNodeStateIcon.ParentColumn = mModelColumn;
                        SelectedModels.NodeControls.Add(exNodeStateIcon);

                        ExtendedNodeTextBox exNameTextBox = new ExtendedNodeTextBox();
                        exNameTextBox.ParentColumn = mModelColumn;
                        exNameTextBox.EditEnabled = false;
                        exNameTextBox.DataPropertyName = "Name";
                        exNameTextBox.StatePropertyName = "IsActive";

                        SelectedModels.NodeControls.Add(exNameTextBox);

                        ExtendedNodeTextBox exSuppliersTextBox = new ExtendedNodeTextBox();
                        exSuppliersTextBox.ParentColumn = mSuppliersColumn;
                        exSuppliersTextBox.EditEnabled = false;
                        exSuppliersTextBox.DataPropertyName = "Suppliers";
                        exSuppliersTextBox.StatePropertyName = "IsActive";

                        SelectedModels.NodeControls.Add(exSuppliersTextBox);

                        ExtendedNodeTextBox exLanguageTextBox = new ExtendedNodeTextBox();
                        exLanguageTextBox.ParentColumn = mLanguageColumn;
                        exLanguageTextBox.EditEnabled = false;
                        exLanguageTextBox.DataPropertyName = "Languages";
                        exLanguageTextBox.StatePropertyName = "IsActive";

                        SelectedModels.NodeControls.Add(exLanguageTextBox);

                        ExtendedNodeTextBox exDescriptionTextBox = new ExtendedNodeTextBox();
                        exDescriptionTextBox.ParentColumn = mDescriptionColumn;
                        exDescriptionTextBox.EditEnabled = false;
                        exDescriptionTextBox.DataPropertyName = "Description";
                        exDescriptionTextBox.StatePropertyName = "IsActive";

                        SelectedModels.NodeControls.Add(exDescriptionTextBox);

                        SelectedModels.UseColumns = true;

                }

                /// <summary>
                /// Pulls all visible texts from LanguageResources. The constructor and
                /// ChangeLanguage call it, so keys added here take effect on both paths.
                /// </summary>
                private void SetControlsTextInCurentLanguage()
                {
                        mExportSelectFileDescriptionLabel.Text = LanguageResources.GetString("ExportStartCreatePageMainDescription");
                        mExportSelectFileLabel.Text = LanguageResources.GetString("ExportStartCreatePageMainText");
                        mSelectedModelsDescriptionLabel.Text = LanguageResources.GetString("SelectedModels");
                        mModelColumn.Text = LanguageResources.GetString("ModelColumn");
                        mLanguageColumn.Text = LanguageResources.GetString("LanguageColumn");
                        mDescriptionColumn.Text = LanguageResources.GetString("DescriptionColumn");
                        mSuppliersColumn.Text = LanguageResources.GetString("Supplier");
                        // Replaces the Next button caption with the localized Export text.
                        mNextText = LanguageResources.GetString("&Export");
                        mV32Compatible.Text = LanguageResources.GetString("ExportCompatibleWithV32");

                }

                /// <summary>
                /// Changes page language when the application language is changed.
                /// </summary>
                public override void ChangeLanguage()
                {
                        // The page's own texts, including mNextText, are updated before the base
                        // call runs.
                        SetControlsTextInCurentLanguage();
                        base.ChangeLanguage();
                }

                /// <summary>
                /// Gets the next page.
                /// </summary>
                /// <value>
                /// The next page.
                /// </value>
                public override string Next
                {
                        // This getter has side effects: it clears mViewChanged and runs the
                        // free-space check on every read. An empty string keeps the wizard on this
                        // page; otherwise the flag is set and the OperationProgress page is
                        // returned.
                        get
                        {
                                mViewChanged = false;

                                bool hasEnoughSpace = CheckFreeSpaceHelper.Instance.CheckFreeSize(ExportFilePath, ExportSize, TORVATRAWizardPresenter.TORVATRAOperation.CreateCDM, true);

                                if (!hasEnoughSpace)
                                        return string.Empty;
                                else
                                        mViewChanged = true;

                                return "OperationProgress";
                        }
                }
                /// <summary>
                /// TORVATRAPage's ViewChanged property.
                /// </summary>
                public bool ViewChanged
                {
                        // Read-once value: after EnterPage the first read returns true and a
                        // second read returns false, unless something sets it again in between.
                        get
                        {
                                bool result = mViewChanged;
                                mViewChanged = false;
                                return result;
                        }

                        set
                        {
                                mViewChanged = value;
                        }
                }

                /// <summary>
                /// Gets the selected models.
                /// </summary>
                /// <value>
                /// The selected models.
                /// </value>
                public ExtendedTreeListView SelectedModels
                {
                        // Exposes the list so callers can fill it and subscribe to it; the
                        // constructor attaches its own handlers through this property.
                        get
                        {
                                return mSelectedModelsListView;
                        }
                }

                /// <summary>
                /// Gets a value indicating whether [export compatible with v32].
                /// </summary>
                /// <value>
                /// <c>true</c> if [export compatible with v32]; otherwise, <c>false</c>.
                /// </value>
                public bool ExportCompatibleWithV32
                {
                        get
                        {
                                // Reads the checkbox live, so the value reflects its state at the
                                // moment of reading.
                                return mV32Compatible.Checked;
                        }
                }
                #endregion

                #region private methods


                /// <summary>
                /// Stores the reported size, then compares the old and new enabled state so the
                /// wizard form hears only about transitions.
                /// </summary>
                private void SelectedModels_SelectionChanged(object sender, SelectionSizeChangedEventsArgs evt)
                {
                        ExportSize = evt.Size;
                        bool nextEnabled = mNextEnabled;

                        // Example: sizes 0 then 500 enable Next and raise the event; 500 then 800
                        // raises nothing; 800 then 0 disables Next and raises it again.
                        mNextEnabled = evt.Size > 0;
                        if (nextEnabled != mNextEnabled)
                        {
                                //Send page changed event to wizard form to enable or disable next button and
                                //the knots on the wizard page picture.
                                SendPageChangedEvent();
                        }
                }

                /// <summary>
                /// Clears the enabled state without raising the page-changed event, so the next
                /// selection with a positive size counts as a transition and raises it.
                /// </summary>
                private void SelectedModels_NewModelAttachedToTreeListView(object sender, EventArgs args)
                {
                        mNextEnabled = false;
                }

                /// <summary>
                /// TORVATRAPageBase's "EnterPage" method.
                /// </summary>
                /// <param name="previous">String that contains previous page name</param>
                public override void EnterPage(string previous)
                {
                        // Each entry starts from zero size and marks the view changed before the
                        // base page runs its own entry logic.
                        ExportSize = 0;
                        mViewChanged = true;

                        base.EnterPage(previous);
                }

                #endregion

                #region "Auto-generated by Visual Editor!!!"

                /// <summary>
                /// Clean up any resources being used.
                /// </summary>
                protected override void Dispose(bool disposing)
                {
                        // components owns the ImageList and is released only on an explicit
                        // dispose, not from a finalizer path.
                        if (disposing && components != null)
                        {
                                components.Dispose();
                        }
                        base.Dispose(disposing);
                }

                /// <summary>
                /// Lays the page out as a table with three columns: fixed 20-pixel margins around a
                /// filling middle column. It has eight rows; the list sits in row 4, the one
                /// percent-sized row, so it absorbs resizing, and the V3.2 checkbox sits in row 6.
                /// The Suppliers column is created and bound but hidden through IsVisible.
                /// </summary>
                private void InitializeComponent()
                {
                        this.components = new System.ComponentModel.Container();
                        System.ComponentModel.ComponentResourceManager resources = new ComponentResourceManager(typeof(ExportStartCreatePage));
                        this.mExportSelectFileDescriptionLabel = new System.Windows.Forms.Label();
                        this.mExportSelectFileLabel = new System.Windows.Forms.Label();
                        this.mSelectedModelsDescriptionLabel = new System.Windows.Forms.Label();
                        this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
                        this.mSelectedModelsListView = new TORVATRA.TLV.ExtendedControls.ExtendedTreeListView();
                        this.mModelColumn = new Melrovex.TLV.Tree.TreeColumn();
                        this.mSuppliersColumn = new Melrovex.TLV.Tree.TreeColumn();
                        this.mLanguageColumn = new Melrovex.TLV.Tree.TreeColumn();
                        this.mDescriptionColumn = new Melrovex.TLV.Tree.TreeColumn();
                        this.mV32Compatible = new System.Windows.Forms.CheckBox();
                        this.mStateIcons = new System.Windows.Forms.ImageList(this.components);
                        this.tableLayoutPanel1.SuspendLayout();
                        this.SuspendLayout();
                        // 
                        // mExportSelectFileDescriptionLabel
                        // 
                        this.mExportSelectFileDescriptionLabel.AutoEllipsis = true;
                        this.mExportSelectFileDescriptionLabel.AutoSize = true;
                        this.mExportSelectFileDescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill;
                        this.mExportSelectFileDescriptionLabel.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
                        this.mExportSelectFileDescriptionLabel.Location = new System.Drawing.Point(23, 23);
                        this.mExportSelectFileDescriptionLabel.Name = "mExportSelectFileDescriptionLabel";
                        this.mExportSelectFileDescriptionLabel.Size = new System.Drawing.Size(808, 16);
                        this.mExportSelectFileDescriptionLabel.TabIndex = 20;
                        this.mExportSelectFileDescriptionLabel.Text = "The list below shows data models to be added to the SCDM file. Click \'Next\' to star" +
                            "t SCDM file creation. This operation may take few minutes.";
                        // 
                        // mExportSelectFileLabel
                        // 
                        this.mExportSelectFileLabel.AutoEllipsis = true;
                        this.mExportSelectFileLabel.AutoSize = true;
                        this.mExportSelectFileLabel.Dock = System.Windows.Forms.DockStyle.Fill;
                        this.mExportSelectFileLabel.Font = new System.Drawing.Font("Tahoma", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
                        this.mExportSelectFileLabel.Location = new System.Drawing.Point(23, 0);
                        this.mExportSelectFileLabel.Name = "mExportSelectFileLabel";
                        this.mExportSelectFileLabel.Size = new System.Drawing.Size(808, 23);
                        this.mExportSelectFileLabel.TabIndex = 19;
                        this.mExportSelectFileLabel.Text = "Export Data Models - Confirm Creation";
                        this.mExportSelectFileLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
                        // 
                        // mSelectedModelsDescriptionLabel
                        // 
                        this.mSelectedModelsDescriptionLabel.AutoEllipsis = true;
                        this.mSelectedModelsDescriptionLabel.AutoSize = true;
                        this.mSelectedModelsDescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill;
                        this.mSelectedModelsDescriptionLabel.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
                        this.mSelectedModelsDescriptionLabel.Location = new System.Drawing.Point(23, 46);
                        this.mSelectedModelsDescriptionLabel.Name = "mSelectedModelsDescriptionLabel";
                        this.mSelectedModelsDescriptionLabel.Size = new System.Drawing.Size(808, 14);
                        this.mSelectedModelsDescriptionLabel.TabIndex = 21;
                        this.mSelectedModelsDescriptionLabel.Text = "Selected models:";
                        // 
                        // tableLayoutPanel1
                        // 
                        this.tableLayoutPanel1.ColumnCount = 3;
                        this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
                        this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
                        this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
                        this.tableLayoutPanel1.Controls.Add(this.mSelectedModelsListView, 1, 4);
                        this.tableLayoutPanel1.Controls.Add(this.mExportSelectFileLabel, 1, 0);
                        this.tableLayoutPanel1.Controls.Add(this.mExportSelectFileDescriptionLabel, 1, 1);
                        this.tableLayoutPanel1.Controls.Add(this.mSelectedModelsDescriptionLabel, 1, 3);
                        this.tableLayoutPanel1.Controls.Add(this.mV32Compatible, 1, 6);
                        this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
                        this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 131);
                        this.tableLayoutPanel1.Name = "tableLayoutPanel1";
                        this.tableLayoutPanel1.RowCount = 8;
                        this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
                        this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
                        this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
                        this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
                        this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
                        this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
                        this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
                        this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
                        this.tableLayoutPanel1.Size = new System.Drawing.Size(854, 289);
                        this.tableLayoutPanel1.TabIndex = 23;
                        // 
                        // mSelectedModelsListView
                        // 
                        this.mSelectedModelsListView.Columns.Add(this.mModelColumn);
                        this.mSelectedModelsListView.Columns.Add(this.mSuppliersColumn);
                        this.mSelectedModelsListView.Columns.Add(this.mLanguageColumn);
                        this.mSelectedModelsListView.Columns.Add(this.mDescriptionColumn);
                        this.mSelectedModelsListView.Dock = System.Windows.Forms.DockStyle.Fill;
                        this.mSelectedModelsListView.FullRowSelect = true;
                        this.mSelectedModelsListView.GridLineStyle = ((Melrovex.TLV.Tree.GridLineStyle)((Melrovex.TLV.Tree.GridLineStyle.Horizontal | Melrovex.TLV.Tree.GridLineStyle.Vertical)));
                        this.mSelectedModelsListView.HideSelection = false;
                        this.mSelectedModelsListView.Location = new System.Drawing.Point(23, 63);
                        this.mSelectedModelsListView.Name = "mSelectedModelsListView";
                        this.mSelectedModelsListView.ShowPlusMinus = true;
                        this.mSelectedModelsListView.Size = new System.Drawing.Size(808, 173);
                        this.mSelectedModelsListView.TabIndex = 24;
                        this.mSelectedModelsListView.UseColumns = true;
                        // 
                        // mModelColumn
                        // 
                        this.mModelColumn.Text = "Model";
                        this.mModelColumn.SortOrder = System.Windows.Forms.SortOrder.None;

                        this.mSuppliersColumn.Sortable = false;

                        this.mModelColumn.Width = 195;
                        this.mModelColumn.MinColumnWidth = 195;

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
                        // mV32Compatible
                        // 
                        this.mV32Compatible.AutoSize = true;
                        this.mV32Compatible.Location = new System.Drawing.Point(23, 249);
                        this.mV32Compatible.Name = "mV32Compatible";
                        this.mV32Compatible.Size = new System.Drawing.Size(262, 17);
                        this.mV32Compatible.TabIndex = 23;
                        this.mV32Compatible.Text = "Export compatible with Data Model Manager v3.2";
                        this.mV32Compatible.UseVisualStyleBackColor = true;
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
                        // ExportStartCreatePage
                        // 
                        this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
                        this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
                        this.CancelEnabled = true;
                        this.CancelVisible = true;
                        this.Controls.Add(this.tableLayoutPanel1);
                        this.Name = "ExportStartCreatePage";
                        this.NextEnabled = true;
                        this.NextVisible = true;
                        this.Padding = new System.Windows.Forms.Padding(0, 131, 0, 0);
                        this.PreviousEnabled = true;
                        this.PreviousVisible = true;
                        this.Size = new System.Drawing.Size(854, 420);
                        this.Controls.SetChildIndex(this.tableLayoutPanel1, 0);
                        this.tableLayoutPanel1.ResumeLayout(false);
                        this.tableLayoutPanel1.PerformLayout();
                        this.ResumeLayout(false);
                        this.PerformLayout();
                }
                #endregion
        }
}
