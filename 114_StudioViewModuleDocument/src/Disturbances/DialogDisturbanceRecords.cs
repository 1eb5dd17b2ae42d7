/*
 * Shows a modal Windows Forms dialog that lists the disturbance records on a device and lets the
 * user extract or save one in a chosen format. The constructor builds the controls, drops the four
 * S columns and the info icon when SOF is not supported, and outside design mode creates a
 * presenter that is handed this form, the device and the worker. Start refills the format list,
 * asks the presenter to load the record list and then shows the dialog. The public view methods
 * check InvokeRequired and marshal to the UI thread before the private …LT methods touch any
 * control. Button and format-box states are recomputed from the list's items and selection
 * whenever an operation starts or ends, the list is refreshed or the selection changes.
 */
using Studio.MsgBox;
using Melrovex.Globalization;

using Studio.Data.Driver;
using Studio.Data.Facade;
using Studio.Data.Facade.Workers;
using Studio.Data.Model.Configuration;
using Studio.View.Controls;
using Studio.View.Library;
using Studio.View.Module.Document.Properties;

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Studio.View.Module.Document.Disturbances {
    /// <summary>
    /// Dialog for Disturbance record library extraction.
    /// </summary>
    public class DialogDisturbanceRecords : Form, IDialogDisturbancesView, IView {
        /// <summary>
        /// Initializes a new instance of the <see cref="DialogDisturbanceRecords"/> class.
        /// </summary>
        protected DialogDisturbanceRecords() : this(null, false, null) {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DialogDisturbanceRecords"/> class.
        /// </summary>
        /// <param name="device">Device.</param>
        /// <param name="extract">Extract.</param>
        /// <param name="worker">Worker. No-Process in case of null value</param>
        public DialogDisturbanceRecords( DataDevice device, bool extract, ExtractDRWorker worker) : this( device, extract, worker, false){
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DialogDisturbanceRecords"/> class.
        /// </summary>
        /// <param name="device">Device.</param>
        /// <param name="extract">Extract.</param>
        /// <param name="worker">Worker. No-Process in case of null value</param>
        /// <param name="extractButtonVisibleOrEnabled">if True then the button is Visible otherwise Enabled.</param>
        public DialogDisturbanceRecords( DataDevice device, bool extract, ExtractDRWorker worker, bool extractButtonVisibleOrEnabled)
            : this(device, extract, worker, extractButtonVisibleOrEnabled, false, false) {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DialogDisturbanceRecords"/> class.
        /// </summary>
        /// <param name="device">Device.</param>
        /// <param name="extract">Extract.</param>
        /// <param name="worker">Worker. No-Process in case of null value</param>
        /// <param name="extractButtonVisibleOrEnabled">if True then the button is Visible otherwise Enabled.</param>
        public DialogDisturbanceRecords(DataDevice device, bool extract, ExtractDRWorker worker, bool extractButtonVisibleOrEnabled, bool saveButtonVisibleOrEnabled, bool isSOFSupported) {
            // Extract is stored before any control exists because
            // ExtractButton_GetVisibleOrEnabledCondition reads it on every state refresh.
            this.Extract = extract;
            mExtractButtonVisibleOrEnabled = extractButtonVisibleOrEnabled;
            mSaveButtonVisibleOrEnabled = saveButtonVisibleOrEnabled;
            mIsSOFSupported = isSOFSupported;
            InitializeComponent();
            // FormatProvider can only be assigned after construction, so here this call returns at
            // once and the combo box keeps the items set in InitializeComponent.
            mTSCBFormat_UpdateItems();

            // Columns are removed by reference, so TimeStamp becomes the last column, which
            // UpdateViewLT later stretches to fill the row.
            if (!mIsSOFSupported) {
                listView.Columns.Remove(columnHeaderS1);
                listView.Columns.Remove(columnHeaderS2);
                listView.Columns.Remove(columnHeaderS3);
                listView.Columns.Remove(columnHeaderS4);
                mPictureSelectPanel.Hide();
            }

            // mPresenter is created only in this branch, and the Reload, Extract, Save and closing
            // handlers all call it.
            if (!this.DesignMode) {
                mPresenter = new DialogDisturbancesPresenter(this, device, worker);
                ChangeLanguage(LanguageResources.Manager);
                // This runs after ChangeLanguage, so the tool strip items already carry their
                // localized texts when their widths are summed.
                SetDialogWidth();
            }
        }

        /// <summary>
        /// Gets an value indicating whether it is extractable or not.
        /// </summary>
        /// <value>True if extractable --> save-SOF file command else only Save-SOF File available.</value>
        protected bool Extract {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the provider which supplies format to the user to extract/save the file.
        /// </summary>
        public IDisturbanceFormatProvider FormatProvider {
            get;
            set;
        }

        /// <summary>
        /// Replaces the combo box items with the provider's formats for its current Mode and
        /// selects its default entry; it does nothing while FormatProvider or the combo box is
        /// null.
        /// </summary>
        private void mTSCBFormat_UpdateItems() {
            if (mTSCBFormat == null || FormatProvider == null) {
                return;
            }

            mTSCBFormat.Items.Clear();
            mTSCBFormat.Items.AddRange(FormatProvider.SupportedFormats);

            // With two supported formats, a default index of 1 selects the second one, while a
            // default index of 2 leaves no selection (-1), so SelectedFormatAsText then yields an
            // empty string.
            int lDefIndex = FormatProvider.DefaultFormatIndex;

            if (mTSCBFormat.Items.Count > lDefIndex) {
                mTSCBFormat.SelectedIndex = FormatProvider.DefaultFormatIndex;
            }
            else {
                mTSCBFormat.SelectedIndex = -1;
            }
        }

        /// <summary>
        /// Returns the selected format's text, or an empty string when nothing is selected; this
        /// text is passed to the presenter with each extract or save request.
        /// </summary>
        private string SelectedFormatAsText {
            get {
                if (mTSCBFormat == null || mTSCBFormat.SelectedItem == null) {
                    return string.Empty;
                }

                return mTSCBFormat.SelectedItem.ToString();
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance has data.
        /// </summary>
        protected bool HasData {
            get { return listView.Items.Count > 0; }
        }
        /// <summary>
        /// Gets a value indicating whether this instance has selection.
        /// </summary>
        protected bool HasSelection {
            get { return listView.SelectedItems.Count > 0; }
        }

        /// <summary>
        /// Delegate used to marshal ReportProgressLT through Invoke.
        /// </summary>
        private delegate void DelegatePintPintRvoid(int val, int max);

        /// <summary>
        /// The first progress report switches the bar from the marquee set by StartOperationLT to a
        /// block display. Value is assigned before Maximum, so with the fixed maximum of 100 a
        /// value outside 0 to 100 makes the progress bar throw ArgumentOutOfRangeException.
        /// </summary>
        private void ReportProgressLT(int value, int max) {
            if (progressBar.Style == ProgressBarStyle.Marquee) {
                progressBar.Style = ProgressBarStyle.Blocks;
            }

            progressBar.Value = value;
            progressBar.Maximum = max;
        }
        /// <summary>
        /// The marquee indicates busy work until the first progress value arrives.
        /// </summary>
        private void StartOperationLT() {
            progressBar.Visible = true;
            progressBar.Style = ProgressBarStyle.Marquee;

            EnableListAndButtonsLT(false);
        }

        private void EndOperationLT() {
            progressBar.Visible = false;

            EnableListAndButtonsLT(true);
        }

        /// <summary>
        /// During an operation the cancel button reads Abort, otherwise Close; either way its click
        /// calls Close, and OnClosing turns that into a cancel request while the worker is busy.
        /// </summary>
        private void EnableListAndButtonsLT(bool enabled) {
            listView.Enabled = enabled;
            mTSBReload.Enabled = enabled;
            if (enabled) {
                mTSBCancel.Text = LanguageResources.GetString("Close");
            }
            else {
                mTSBCancel.Text = LanguageResources.GetString("Abort");
            }

            EnableButtonLT(enabled);
        }

        /// <summary>
        /// Besides the two buttons, the format label and combo box are enabled only when the list
        /// holds at least one record.
        /// </summary>
        private void EnableButtonLT(bool enabled) {
            bool haveData = HasData;

            ExtractButton_SetState(enabled);
            SaveButton_SetState(enabled);

            mTSCBFormat.Enabled = haveData && enabled;
            mTSLFormat.Enabled = haveData && enabled;
        }

        /// <summary>
        /// The constructor flag decides whether the computed condition hides or just disables the
        /// button; SaveButton_SetState follows the same pattern with its own flag.
        /// </summary>
        private void ExtractButton_SetState(bool enabled) {
            bool lVisibleOrEnabled = ExtractButton_GetVisibleOrEnabledCondition(enabled);
            if (mExtractButtonVisibleOrEnabled) {
                mTSBExtract.Visible = lVisibleOrEnabled;
            }
            else {
                mTSBExtract.Enabled = lVisibleOrEnabled;
            }
        }

        private void SaveButton_SetState(bool enabled) {
            bool lVisibleOrEnabled = SaveButton_GetVisibleOrEnabledCondition(enabled);
            if (mSaveButtonVisibleOrEnabled) {
                mTSBSave.Visible = lVisibleOrEnabled;
            } else {
                mTSBSave.Enabled = lVisibleOrEnabled;
            }
        }

        /// <summary>
        /// Gets the condition which say that the Extract button is visible or enabled in present scenario.
        /// </summary>
        /// <param name="enabled"><b>true</b> if enabled otherwise disable.</param>
        /// <returns><b>true</b> if visible or enabled otherwise <b>false</b>.</returns>
        protected virtual bool ExtractButton_GetVisibleOrEnabledCondition(bool enabled) {
            // Extract is allowed only when a row is selected whose Tag is an IDisturbance with ID
            // 0 and Extract is true. For example, a selected record with ID 3 gives false, and a
            // Tag that is not an IDisturbance leaves the ID at -1, which also gives false.
            int lServerId = -1;
            if (HasSelection) {
                IDisturbance lDisturbance = null;
                lDisturbance = listView.SelectedItems[0].Tag as IDisturbance;
                if (lDisturbance != null) {
                    lServerId = lDisturbance.ID;
                } else {
                    lServerId = -1;
                }
            }
            return enabled && HasData && HasSelection && this.Extract && lServerId == 0;
        }

        /// <summary>
        /// Gets the condition which say that the Save button is visible or enabled in present scenario.
        /// </summary>
        /// <param name="enabled"><b>true</b> if enabled otherwise disable.</param>
        /// <returns><b>true</b> if visible or enabled otherwise <b>false</b>.</returns>
        protected virtual bool SaveButton_GetVisibleOrEnabledCondition(bool enabled) {
            // Save needs no record ID check, only an enabled state, loaded data and a selection.
            return enabled && HasData && HasSelection;
        }

        #region LT 0.32.59

        /// <summary>
        /// Shows the message on the info panel; the flag is forwarded as the panel's state.
        /// </summary>
        private void ShowPanelLT(string message, bool state) {
            panelInfo.ShowPanel(message, state);
        }

        #endregion

        #region LT 3.14.4034 Small SN Info
        void ShowInfPanelLT(string message, bool state) {
            panelInfo.ShowPanelInf(message, state);
        }
        #endregion

        #region LT 0.32.58

        private delegate void DelegatePstringPboolRvoid(string str, bool state);

        /// <summary>
        /// Called directly without Invoke, relying on the info panel's own thread-safe hide; every
        /// user action starts with it to clear the previous message.
        /// </summary>
        private void HidePanel() {

            panelInfo.HideThreadSafe();
        }

        #endregion

        /// <summary>
        /// The list is replaced inside BeginUpdate/EndUpdate so it redraws once; a null list just
        /// clears it. A width of -2 sizes the last column to fill the remaining space. An empty
        /// result shows a message box on the UI thread before the buttons are refreshed.
        /// </summary>
        private void UpdateViewLT(List<ListViewItem> list) {
            listView.BeginUpdate();
            listView.Items.Clear();
            if (list != null) {
                listView.Items.AddRange(list.ToArray());
            }
            listView.Columns[listView.Columns.Count - 1].Width = -2;
            listView.EndUpdate();
            if (listView.Items.Count == 0) {
                StudioMessageBox.Show(String.Format("{0}.", LanguageResources.GetString("NoDisturbanceRecordsFound")));
            }
            EnableButtonLT(true);
        }

        /// <summary>
        /// Localizes the form.
        /// </summary>
        /// <param name="rm">Resource manager.</param>
        public virtual void ChangeLanguage(IResourceManager rm) {
            this.Text = rm.GetString("DisturbanceRecords");
            // Builds a two-line prompt: the reload hint, a line break, then the record-choice text
            // followed by a colon.
            label2.Text = String.Format("{0}{1}{2}:", rm.GetString("ToLoadDisturbancesListPleaseClickOnReloadButton"), Environment.NewLine, rm.GetString("ChooseDisturbanceRecordFromList"),":");
            mTSBSave.Text = rm.GetString("&Save");
            mTSBExtract.Text = rm.GetString("Extract");
            mTSBReload.Text = rm.GetString("Reload");
            // The caption starts as Abort because Start immediately begins loading the list, and
            // EndOperationLT switches it to Close.
            mTSBCancel.Text = rm.GetString("Abort");
            mTSLFormat.Text = rm.GetString("ComTradeFormat");
            columnHeaderID.Text = rm.GetString("ID");
            columnHeaderTimeStamp.Text = rm.GetString("TimeStamp");
            mTSCBFormat.ToolTipText = rm.GetString("ComTradeFormat");
            mToolTipSOF.SetToolTip(mPictureSelectPanel, rm.GetString("TooltipSOFKeyToSymbols"));
        }

        #region Events

        /// <summary>
        /// Reloading the list goes through the same presenter call that Start uses.
        /// </summary>
        private void mTSBReload_Click(object sender, EventArgs e) {
            HidePanel();
            mPresenter.StartWork(DRWorkModeEnum.DisturbancesListExtract);
        }

        private void mTSBCancel_Click(object sender, EventArgs e) {
            Close();
        }
        /// <summary>
        /// The selected row's Tag is passed to the presenter as the record, together with the
        /// format text; with no selection nothing happens.
        /// </summary>
        private void buttonExtract_Click(object sender, EventArgs e) {
            HidePanel();
            if (listView.SelectedItems.Count == 0) {
                return;
            }

            mPresenter.StartWork(DRWorkModeEnum.DisturbanceExtract, listView.SelectedItems[0].Tag, SelectedFormatAsText);
        }

        private void buttonSave_Click(object sender, EventArgs e) {
            HidePanel();
            if (listView.SelectedItems.Count == 0) {
                return;
            }

            mPresenter.StartWork(DRWorkModeEnum.DisturbanceSave, listView.SelectedItems[0].Tag, SelectedFormatAsText);
        }

        /// <summary>
        /// The list raises this event both when an item is deselected and when one is selected, so
        /// the buttons are enabled only for a selection. FormatProvider must be set by then,
        /// because its Mode is switched by the record's compression flag before the format list is
        /// rebuilt for that mode.
        /// </summary>
        private void listView_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e) {
            HidePanel();
            EnableButtonLT(e.Item != null && e.IsSelected);
            if (e.Item == null) {
                return;
            }
            
            IDisturbance lDisturbance = e.Item.Tag as IDisturbance;
            if (lDisturbance != null && lDisturbance.IsCompressed == true) {
                FormatProvider.Mode = DisturbanceFormatProviderModeEnum.Compressed;
            } else {
                FormatProvider.Mode = DisturbanceFormatProviderModeEnum.UnCompressed;
            }

            mTSCBFormat_UpdateItems();
        }

        #endregion

        /// <summary>
        /// Dispose resources.
        /// </summary>
        /// <param name="disposing"><b>true</b> if disposing otherwise <b>false</b>.</param>
        protected override void Dispose(bool disposing) {
            // Exceptions from disposing the components and from the base disposal are caught and
            // discarded, so disposal itself never throws.
            try {
                if (disposing && components != null) {
                    components.Dispose();
                }
            }
            catch (Exception) { }
            finally {
                try {
                    base.Dispose(disposing);
                }
                catch (Exception) { }
            }
        }

        /// <summary>
        /// On closing.
        /// </summary>
        /// <param name="e">Event argument.</param>
        protected override void OnClosing(CancelEventArgs e) {
            // While the worker is busy, closing is refused and a cancel is requested instead, so
            // the user has to close again once the operation stops.
            if (mPresenter.Worker.IsBusy) {
                mPresenter.CancelWork();
                e.Cancel = true;
            }
            base.OnClosing(e);
        }

        /// <summary>
        /// Start the dialog.
        /// </summary>
        /// <param name="parent">Parent window.</param>
        public void Start(Form parent) {
            // Refreshes the formats in case FormatProvider was assigned after construction, starts
            // loading the record list, then blocks in ShowDialog until the dialog closes.
            mTSCBFormat_UpdateItems();
           
            mPresenter.StartWork(DRWorkModeEnum.DisturbancesListExtract);
            ShowDialog(parent);
        }

        /// <summary>
        /// Updates the view.
        /// </summary>
        /// <param name="list">List of disturbance records.</param>
        public void UpdateView(List<ListViewItem> list) {
            // Checks the list view's thread rather than the form's; both belong to the same UI
            // thread.
            if (listView.InvokeRequired) {
                listView.Invoke(new Action<List<ListViewItem>>(UpdateViewLT), new object[] { list });
                return;
            }
            UpdateViewLT(list);
        }

        /// <summary>
        /// Reports the progress.
        /// </summary>
        /// <param name="percentage">Progress percentage.</param>
        public void ReportProgress(int percentage) {
            if (InvokeRequired) {
                // Progress is always shown against a fixed maximum of 100, so the caller passes a
                // percentage.
                Invoke(new DelegatePintPintRvoid(ReportProgressLT), new object[] { percentage, 100 });
                return;
            }
            ReportProgressLT(percentage, 100);
        }

        /// <summary>
        /// Shows the message.
        /// </summary>
        /// <param name="message">Message.</param>
        /// <param name="errorState"><c>true</c> is error state, otherwise <c>false</c></param>
        public void ShowMessage(string message, bool errorState) {
            ShowMessage(message, errorState, false);
        }

        /// <summary>
        /// showPrompt selects the panel's info-style display instead of the normal message display;
        /// in both cases the call is marshalled to the UI thread when needed.
        /// </summary>
        public void ShowMessage(string message, bool errorState, bool showPrompt) {
            
            if (showPrompt) {
                object[] lPrompt = { message, errorState };
                if (InvokeRequired) {
                    Invoke(new DelegatePstringPboolRvoid(ShowInfPanelLT), lPrompt);
                    return;
                }
                ShowInfPanelLT(message, errorState);
                return;
            }

            object[] lArg = { message, errorState };
            if (InvokeRequired) {
                Invoke(new DelegatePstringPboolRvoid(ShowPanelLT), lArg);
                return;
            }
            ShowPanelLT(message, errorState);
        }

        /// <summary>
        /// Start Operation.
        /// </summary>
        public void StartOperation() {
            if (InvokeRequired) {
                Invoke(new MethodInvoker(this.StartOperationLT));
                return;
            }
            StartOperationLT();
        }

        /// <summary>
        /// End Operation.
        /// </summary>
        public void EndOperation() {
            if (InvokeRequired) {
                Invoke(new MethodInvoker(this.EndOperationLT));
                return;
            }
            EndOperationLT();
        }

        /// <summary>
        /// Widens the dialog so every tool strip item fits, using a 30-pixel allowance plus the sum
        /// of all item widths. For example, items totalling 560 pixels give 590, and a narrower
        /// dialog grows to 590 wide; the dialog is never made narrower.
        /// </summary>
        private void SetDialogWidth() {
            int lTotalWidth = 30;

            foreach (ToolStripItem lToolStripItem in toolStrip1.Items) {
                lTotalWidth = lTotalWidth + lToolStripItem.Size.Width;
            }

            if (this.Size.Width < lTotalWidth) {
                Size = new Size(lTotalWidth, Size.Height);
            }
        }

        /// <summary>
        /// Builds the layout: a table with a 50-pixel hint row, a list row that takes the remaining
        /// height, an auto-sized info panel row and an 8-pixel spacer, with the tool strip docked
        /// at the bottom. The list starts disabled and allows only one selected row; the format box
        /// starts with two fixed items that mTSCBFormat_UpdateItems replaces once a provider is
        /// set.
        /// </summary>
        private void InitializeComponent() {
            this.components = new Container();
            this.tableLayoutPanel = new TableLayoutPanel();
            this.listView = new CCListView();
            this.columnHeaderID = new ColumnHeader();
            this.columnHeaderTimeStamp = new ColumnHeader();
            this.columnHeaderS1 = new ColumnHeader();
            this.columnHeaderS2 = new ColumnHeader();
            this.columnHeaderS3 = new ColumnHeader();
            this.columnHeaderS4 = new ColumnHeader();
            this.panelInfo = new CCInfoPanel();
            this.panel1 = new Panel();
            this.mPictureSelectPanel = new PictureBox();
            this.label2 = new Label();
            this.toolStrip1 = new ToolStrip();
            this.mTSLFormat = new ToolStripLabel();
            this.mTSCBFormat = new ToolStripComboBox();
            this.mTSBExtract = new ToolStripButton();
            this.mTSBSave = new ToolStripButton();
            this.mTSBCancel = new ToolStripButton();
            this.mTSBReload = new ToolStripButton();
            this.toolStripSeparator2 = new ToolStripSeparator();
            this.progressBar = new ToolStripProgressBar();
            this.mToolTipSOF = new ToolTip(this.components);
            this.tableLayoutPanel.SuspendLayout();
            this.panel1.SuspendLayout();
            ((ISupportInitialize)(this.mPictureSelectPanel)).BeginInit();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel
            // 
            this.tableLayoutPanel.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel.ColumnCount = 1;
            this.tableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel.Controls.Add(this.listView, 0, 1);
            this.tableLayoutPanel.Controls.Add(this.panelInfo, 0, 2);
            this.tableLayoutPanel.Controls.Add(this.panel1, 0, 0);
            this.tableLayoutPanel.Dock = DockStyle.Fill;
            this.tableLayoutPanel.Location = new Point(0, 0);
            this.tableLayoutPanel.Name = "tableLayoutPanel";
            this.tableLayoutPanel.RowCount = 4;
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(SizeType.Absolute, 50F));
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(SizeType.Absolute, 8F));
            this.tableLayoutPanel.Size = new Size(549, 321);
            this.tableLayoutPanel.TabIndex = 3;
            // 
            // listView
            // 
            this.listView.Columns.AddRange(new ColumnHeader[] {
                this.columnHeaderID,
                this.columnHeaderTimeStamp,
                this.columnHeaderS1,
                this.columnHeaderS2,
                this.columnHeaderS3,
                this.columnHeaderS4});
            this.listView.Dock = DockStyle.Fill;
            this.listView.Enabled = false;
            this.listView.FullRowSelect = true;
            this.listView.GridLines = true;
            this.listView.HideSelection = false;
            this.listView.Location = new Point(3, 53);
            this.listView.MultiSelect = false;
            this.listView.Name = "listView";
            this.listView.ShowItemToolTips = true;
            this.listView.Size = new Size(543, 201);
            this.listView.TabIndex = 1;
            this.listView.UseCompatibleStateImageBehavior = false;
            this.listView.View = System.Windows.Forms.View.Details;
            this.listView.ItemSelectionChanged += new ListViewItemSelectionChangedEventHandler(this.listView_ItemSelectionChanged);
            // 
            // columnHeaderID
            // 
            this.columnHeaderID.Text = "ID";
            this.columnHeaderID.Width = 61;
            // 
            // columnHeaderTimeStamp
            // 
            this.columnHeaderTimeStamp.Text = "TimeStamp";
            this.columnHeaderTimeStamp.Width = 342;
            // 
            // columnHeaderS1
            // 
            this.columnHeaderS1.Text = "S1";
            this.columnHeaderS1.Width = 30;
            // 
            // columnHeaderS2
            // 
            this.columnHeaderS2.Text = "S2";
            this.columnHeaderS2.Width = 30;
            // 
            // columnHeaderS3
            // 
            this.columnHeaderS3.Text = "S3";
            this.columnHeaderS3.Width = 30;
            // 
            // columnHeaderS4
            // 
            this.columnHeaderS4.Text = "S4";
            this.columnHeaderS4.Width = 30;
            // 
            // panelInfo
            // 
            this.panelInfo.BackColor = Color.Transparent;
            this.panelInfo.Dock = DockStyle.Fill;
            this.panelInfo.Location = new Point(3, 260);
            this.panelInfo.Name = "panelInfo";
            this.panelInfo.Size = new Size(543, 50);
            this.panelInfo.TabIndex = 1;
            this.panelInfo.Visible = false;
            // 
            // panel1
            // 
            this.panel1.BackColor = SystemColors.Info;
            this.panel1.Controls.Add(this.mPictureSelectPanel);
            this.panel1.Controls.Add(this.label2);
            this.panel1.Dock = DockStyle.Fill;
            this.panel1.Location = new Point(3, 3);
            this.panel1.Name = "panel1";
            this.panel1.Size = new Size(543, 44);
            this.panel1.TabIndex = 3;
            // 
            // mPictureSelectPanel
            // 
            this.mPictureSelectPanel.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.mPictureSelectPanel.BackColor = Color.Transparent;
            this.mPictureSelectPanel.Image = Resources.IconInfo16;
            this.mPictureSelectPanel.Location = new Point(503, 6);
            this.mPictureSelectPanel.Margin = new Padding(0);
            this.mPictureSelectPanel.Name = "mPictureSelectPanel";
            this.mPictureSelectPanel.Size = new Size(40, 30);
            this.mPictureSelectPanel.SizeMode = PictureBoxSizeMode.CenterImage;
            this.mPictureSelectPanel.TabIndex = 9;
            this.mPictureSelectPanel.TabStop = false;
            // 
            // label2
            // 
            this.label2.Dock = DockStyle.Fill;
            this.label2.ForeColor = SystemColors.InfoText;
            this.label2.Location = new Point(0, 0);
            this.label2.Name = "label2";
            this.label2.Padding = new Padding(0, 0, 30, 0);
            this.label2.Size = new Size(543, 44);
            this.label2.TabIndex = 2;
            this.label2.Text = "To load disturbances list please click on [Reload] button.\\r\\nChoose disturbance record from list:";
            this.label2.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // toolStrip1
            // 
            this.toolStrip1.CanOverflow = false;
            this.toolStrip1.Dock = DockStyle.Bottom;
            this.toolStrip1.GripStyle = ToolStripGripStyle.Hidden;
            this.toolStrip1.Items.AddRange(new ToolStripItem[] {
                this.mTSLFormat,
                this.mTSCBFormat,
                this.mTSBExtract,
                this.mTSBSave,
                this.mTSBCancel,
                this.mTSBReload,
                this.toolStripSeparator2,
                this.progressBar});
            this.toolStrip1.Location = new Point(0, 321);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new Size(549, 25);
            this.toolStrip1.Stretch = true;
            this.toolStrip1.TabIndex = 4;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // mTSLFormat
            // 
            this.mTSLFormat.Enabled = false;
            this.mTSLFormat.Name = "mTSLFormat";
            this.mTSLFormat.Overflow = ToolStripItemOverflow.Never;
            this.mTSLFormat.Size = new Size(111, 22);
            this.mTSLFormat.Text = "COMTRADE Format";
            // 
            // mTSCBFormat
            // 
            this.mTSCBFormat.AutoSize = false;
            this.mTSCBFormat.DropDownStyle = ComboBoxStyle.DropDownList;
            this.mTSCBFormat.DropDownWidth = 100;
            this.mTSCBFormat.Enabled = false;
            this.mTSCBFormat.Items.AddRange(new object[] {
                "1991",
                "2001"});
            this.mTSCBFormat.MaxDropDownItems = 2;
            this.mTSCBFormat.Name = "mTSCBFormat";
            this.mTSCBFormat.Overflow = ToolStripItemOverflow.Never;
            this.mTSCBFormat.Size = new Size(100, 25);
            this.mTSCBFormat.ToolTipText = "COMTRADE Format";
            // 
            // mTSBExtract
            // 
            this.mTSBExtract.Enabled = false;
            this.mTSBExtract.Image = Resources.DownloadHS;
            this.mTSBExtract.ImageTransparentColor = Color.White;
            this.mTSBExtract.Name = "mTSBExtract";
            this.mTSBExtract.Overflow = ToolStripItemOverflow.Never;
            this.mTSBExtract.Size = new Size(63, 22);
            this.mTSBExtract.Text = "&Extract";
            this.mTSBExtract.Click += new EventHandler(this.buttonExtract_Click);
            // 
            // mTSBSave
            // 
            this.mTSBSave.Enabled = false;
            this.mTSBSave.Image = Resources.saveHS;
            this.mTSBSave.ImageTransparentColor = Color.Magenta;
            this.mTSBSave.Name = "mTSBSave";
            this.mTSBSave.Overflow = ToolStripItemOverflow.Never;
            this.mTSBSave.Size = new Size(51, 22);
            this.mTSBSave.Text = "&Save";
            this.mTSBSave.Click += new EventHandler(this.buttonSave_Click);
            // 
            // mTSBCancel
            // 
            this.mTSBCancel.Alignment = ToolStripItemAlignment.Right;
            this.mTSBCancel.Image = Resources.DeleteHS;
            this.mTSBCancel.ImageTransparentColor = Color.Magenta;
            this.mTSBCancel.Name = "mTSBCancel";
            this.mTSBCancel.Overflow = ToolStripItemOverflow.Never;
            this.mTSBCancel.Size = new Size(63, 22);
            this.mTSBCancel.Text = "Cancel";
            this.mTSBCancel.Click += new EventHandler(this.mTSBCancel_Click);
            // 
            // mTSBReload
            // 
            this.mTSBReload.Alignment = ToolStripItemAlignment.Right;
            this.mTSBReload.Image = Resources.RefreshDocViewHS;
            this.mTSBReload.ImageTransparentColor = Color.Magenta;
            this.mTSBReload.Name = "mTSBReload";
            this.mTSBReload.Overflow = ToolStripItemOverflow.Never;
            this.mTSBReload.Size = new Size(63, 22);
            this.mTSBReload.Text = "&Reload";
            this.mTSBReload.Click += new EventHandler(this.mTSBReload_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Alignment = ToolStripItemAlignment.Right;
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new Size(6, 25);
            // 
            // progressBar
            // 
            this.progressBar.Alignment = ToolStripItemAlignment.Right;
            this.progressBar.Margin = new Padding(5, 3, 5, 3);
            this.progressBar.Name = "progressBar";
            this.progressBar.Overflow = ToolStripItemOverflow.Never;
            this.progressBar.Size = new Size(100, 19);
            this.progressBar.Visible = false;
            // 
            // DialogDisturbanceRecords
            // 
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.BackColor = Color.White;
            this.ClientSize = new Size(549, 346);
            this.Controls.Add(this.tableLayoutPanel);
            this.Controls.Add(this.toolStrip1);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DialogDisturbanceRecords";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Disturbance Records";
            this.tableLayoutPanel.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            ((ISupportInitialize)(this.mPictureSelectPanel)).EndInit();
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        /// <summary>
        /// Set in the constructor outside design mode; it starts, and on close cancels, the work
        /// whose results come back through the public view methods.
        /// </summary>
        private DialogDisturbancesPresenter mPresenter;
        /// <summary>
        /// These two flags select whether ExtractButton_SetState and SaveButton_SetState toggle
        /// Visible or Enabled on their buttons.
        /// </summary>
        private bool mExtractButtonVisibleOrEnabled;
        private bool mSaveButtonVisibleOrEnabled;
        /// <summary>
        /// When false, the constructor removes the S1 to S4 columns and hides the info icon.
        /// </summary>
        bool mIsSOFSupported;

        private IContainer components;

        private CCListView listView;
        private ColumnHeader columnHeaderID;
        private ColumnHeader columnHeaderTimeStamp;
        private TableLayoutPanel tableLayoutPanel;
        private ToolStrip toolStrip1;
        private ToolStripLabel mTSLFormat;
        private ToolStripComboBox mTSCBFormat;
        private ToolStripButton mTSBExtract;
        private ToolStripButton mTSBSave;
        private ToolStripSeparator toolStripSeparator2;
        private ToolStripButton mTSBReload;
        private ToolStripButton mTSBCancel;
        private ToolStripProgressBar progressBar;
        private CCInfoPanel panelInfo;
        private Panel panel1;
        private Label label2;
        private ColumnHeader columnHeaderS1;
        private ColumnHeader columnHeaderS2;
        private ColumnHeader columnHeaderS3;
        private ColumnHeader columnHeaderS4;
        private PictureBox mPictureSelectPanel;
        private ToolTip mToolTipSOF;
    }
}
