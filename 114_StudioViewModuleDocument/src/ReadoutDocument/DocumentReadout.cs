/*
 * Shows a list of readout settings in a grid, lets the user add, remove, reorder and copy them,
 * and starts single or polling reads through DocumentReadoutPresenter. The presenter does the work
 * and calls back into the form through ShowData, AddSetting, UpdateRowStyle, SetViewState,
 * UpdateView and CyclicReadoutStoped; these callbacks can arrive off the UI thread, so they
 * re-enter themselves through Invoke. The grid's row order is kept equal to the presenter's
 * AllSelectedSettingsSequence, and RowsCollection indexes rows by their tag so later style updates
 * can find them. Toolbar enabling is driven by the modes of SetButtonsState. Closing first cancels
 * running work, then asks about unsaved changes, then clears the grid and unlocks the studio in
 * dialog mode.
 */
namespace Studio.View.Module.Document.ReadoutDocument
{
    #region Using Directives

    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Drawing;
    using System.Windows.Forms;
    using Melrovex.Globalization;
    using Studio.Data.Driver;
    using Studio.Data.Driver.File;
    using Studio.Data.Facade.FilesManagement;
    using Studio.Data.Library;
    using Studio.Infrastructure;
    using Studio.MsgBox;
    using Studio.Settings.Properties;
    using Studio.View.Controls;
    using Studio.View.Library;
    using Studio.View.Module.Document.Dialogs;
    using WinFormsUI.Docking;

    #endregion

    /// <summary>
    /// A form that is either shown modally or docked, depending on DialogMode. It keeps only view
    /// state itself and forwards loading, adding, reading and saving to its Presenter.
    /// </summary>
    [SuppressMessage("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses"), SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
    public class DocumentReadout : AbstractFileDocument, IDocumentReadoutView, IModificableDocumentView, IDocumentView, IView, IPrintable, IInternalEditor
    {
        #region Constants

        //module naming convention
        public const string ValueCollumnName = "mDGCValue";
        
        #endregion

        #region Architecture Private Members

        /// <summary>
        /// Set when Read or Poll is clicked. It is cleared by Stop and by the ReadoutStoped mode.
        /// While it is set, the modes that test it keep copy, move and remove off, and the context
        /// menu greys its move and copy items.
        /// </summary>
        private bool                                reading;

        #endregion

        #region Private Constants

        /// <summary>
        /// The smallest offset from the screen's left and top edges when the position is restored.
        /// Twice each margin is also taken from the screen size to cap the restored size, so a
        /// 1080-pixel-high screen allows at most 880 pixels of height.
        /// </summary>
        private const Int32 HorizontalMargin = 100;
        private const Int32 VerticalMargin = 100;

        #endregion

        #region Designer

        /// <summary>
        /// Owns the context menu created in InitializeComponent and is disposed in Dispose.
        /// </summary>
        private IContainer components;

        protected ToolStrip mToolStripCmds;
        private ToolStripButton mTSBSave;
        private ToolStripButton mTSBAdd;
        /// <summary>
        /// Grid with address, group, name and value columns. Its rows must stay in the same order
        /// as AllSelectedSettingsSequence, because moving a row shifts both at the same index.
        /// </summary>
        private DataGridView mDGVList;
        private ToolStripSeparator toolStripSeparator1;
        protected ToolStripButton mTSBRead;
        private DataGridViewTextBoxColumn mDGCAddres;
        private DataGridViewTextBoxColumn mDGCGroup;
        private DataGridViewTextBoxColumn mDGCDescription;
        private DataGridViewTextBoxColumn mDGCValue;
        private ToolStripButton mTSBRemove;
        private ToolStripSeparator toolStripSeparator2;
        protected ToolStripButton mTSBCyclic;
        private ToolStripButton mTSBStop;
        private UCProgressPanel mProgressPanel;
        private ToolStripSeparator toolStripSeparator3;
        private ToolStripMenuItem mTSBSaveToLog;
        private ToolStripDropDownButton mTSBOptions;
        private ToolStripMenuItem mTSBLogfile;
        private ToolStripSeparator toolStripSeparator4;
        /// <summary>
        /// Items are reached by index: 0 moves up, 1 moves down, 2 is a separator and 3 copies.
        /// Reordering the items breaks m_MeaContextMenu_Opening and checkIfFirstOrLast.
        /// </summary>
        private ContextMenuStrip m_MeaContextMenu;
        private ToolStripMenuItem upToolStripMenuItem;
        private ToolStripMenuItem downToolStripMenuItem;
        private ToolStripSeparator toolStripMenuItem1;
        private ToolStripMenuItem copyToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator5;
        private ToolStripButton mTSBUp;
        private ToolStripButton mTSBDown;
        private ToolStripButton mTSBCopy;
        #endregion

        #region Properties
                
        /// <summary>
        /// Created only outside design mode, which is why several methods return early when it is
        /// null.
        /// </summary>
        protected DocumentReadoutPresenter Presenter { get; private set; }
        /// <summary>
        /// Set once closing has been allowed to proceed. It rejects a second OnFormClosing pass,
        /// stops PopulateList mid-fill and makes OnProgressCancel do nothing.
        /// </summary>
        private Boolean IsFormClosing { get; set; }
        /// <summary>
        /// Lets LoadData run only once for the life of the form.
        /// </summary>
        private Boolean IsTemplateLoaded { get; set; }
        /// <summary>
        /// The last mode given to SetButtonsState. OnSetViewState and OnUpdateView apply it again
        /// to restore the toolbar after a progress phase.
        /// </summary>
        private ButtonsModeEnum ButtonsMode { get; set; }
        /// <summary>
        /// When true, CheckModification returns true without asking the user.
        /// </summary>
        public Boolean StopedCheckingModification { get; set; }
        /// <summary>
        /// Index of grid rows keyed by DataGridViewRowsCollection.GenerateKey of each row's tag.
        /// The tag is either an ISetting or an address string, so UpdateRowStyle can find a row
        /// from its setting.
        /// </summary>
        private DataGridViewRowsCollection RowsCollection { get; set; }

        #endregion

        #region Methods
        /// <summary>
        /// Returns the indexed row whose key is built from the tag, or null when no row with that
        /// key was added.
        /// </summary>
        private DataGridViewRow GetCollectedRow(Object tag)
        {
            String key = DataGridViewRowsCollection.GenerateKey(tag);
            if (RowsCollection.Contains(key))
                return RowsCollection[key];
            return null;
        }
        /// <summary>
        /// The constructor sets this to true. In dialog mode, OnLoad loads the template, Show opens
        /// the form modally with the studio locked, and closing unlocks the studio.
        /// </summary>
        public bool DialogMode {get; set;}
        /// <summary>
        /// Inverts the group column's visibility. The value is also passed to the settings
        /// selection dialog in OnAddClick.
        /// </summary>
        public bool HideGroupColumn
        {
            get
            {
                return !(this.mDGCGroup.Visible);
            }
            set
            {
                this.mDGCGroup.Visible = !(value);
            }
        }
        #endregion
        
        #region Constructor
        /// <summary>
        /// Prompt text that ChangeLanguage replaces with the localized resource.
        /// </summary>
        protected string iec103TemplateSaving = "Changing template file will couse lost modified data. Do You want to save data?";
        /// <summary>
        /// The presenter is created before the designer controls exist. Subscribing to cancel,
        /// localizing and restoring the position all come after InitializeComponent because they
        /// write to those controls.
        /// </summary>
        public DocumentReadout()
        {
            DialogMode = true;
            ButtonsMode = ButtonsModeEnum.DataLoad;
            RowsCollection = new DataGridViewRowsCollection();
            if (DesignMode == false)
            {
                Presenter = new DocumentReadoutPresenter(this);
            }
            InitializeComponent();
            InitializeComponentEx();

            if(DesignMode == false)
            {
                this.mProgressPanel.Cancel += OnProgressCancel;
                ChangeLanguage(LanguageResources.Manager);
                RestorePositionAndSize();
            }
        }
        /// <summary>
        /// Applies the default row style to the whole grid, so rows only need their own style when
        /// they differ, such as disabled addresses.
        /// </summary>
        private void InitializeComponentEx()
        {
            mDGVList.DefaultCellStyle = DataGridViewStyleHelper.GetStyle(Document.RowStyle.Default);
        }
        #endregion

        #region Events

        /// <summary>
        /// In dialog mode the template is loaded from the presenter's own proxy. In docked mode
        /// LoadData is left for the caller.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            if (DialogMode)
            {
                LoadData(Presenter.TemplateFileProxy);
            }
           
        }
        /// <summary>
        /// The position is saved before the presenter hangs up its toolbox connection.
        /// base.OnClosing sits in finally so it still runs if either step throws.
        /// </summary>
        protected override void OnClosing(CancelEventArgs e)
        {

            try
            {
                // Save size and position of form
                SavePositionAndSize();

                // hang up connection from Toolbox (advanced features)
                Presenter.ShowToolboxToHangUpConnection();
            }
            finally
            {
                base.OnClosing(e);
            }
        }
        /// <summary>
        /// When work is running, the close is always cancelled. CancelCurrentWork is asked only
        /// once, while no cancellation is pending, and the toolbar is frozen meanwhile. A
        /// re-entrant pass with IsFormClosing already set is cancelled and marked
        /// cancelationPending, so the finally block keeps IsFormClosing and the wait cursor. A veto
        /// from CheckModification resets IsFormClosing so a later close can try again. In dialog
        /// mode "UnlockStudio" runs whenever IsFormClosing is still true at the end.
        /// </summary>
        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            bool cancelationPending = false;
            //cancel form closing to check if another work is pending then restart close
            if (Presenter.IsWorking)
            {
                if (Presenter.CancelationPending == false)
                {
                    this.SetButtonsState(ButtonsModeEnum.UIFreez);
                    Presenter.CancelCurrentWork(true);
                }
                e.Cancel = true;
                base.OnFormClosing(e);
                return;
            }
            //cancel closure if recursive call, user closing form or data modified
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                if (IsFormClosing == true)
                {
                    cancelationPending = true;
                    e.Cancel = true;
                    base.OnFormClosing(e);
                    return;
                }
                
                IsFormClosing = true;

                if (CheckModification() == false)
                {
                    e.Cancel = true;
                }
                // finish work
                if (!e.Cancel)
                {
                    Presenter.OnViewClosing();
                    this.mDGVList.Rows.Clear();
                    this.RowsCollection.Clear();

                    IsFormClosing = true;
                }
            }
            finally
            {
                base.OnFormClosing(e);
                if (!cancelationPending && e.Cancel)
                {
                    IsFormClosing = false;
                }

                if (!cancelationPending)
                {
                    Cursor.Current = Cursors.Default;
                }
                
                if (this.DialogMode && IsFormClosing)
                {
                    Infrastructure.CommandManager.GetCommand("UnlockStudio").Execute();
                }
            }
        }
        
        /// <summary>
        /// Starts the presenter's asynchronous load and only then sets IsModified. LoadData passes
        /// false so a fresh template starts unmodified.
        /// </summary>
        public void ReloadData(bool ismodified)
        {
            if (Presenter == null)
                return;
                        
            Presenter.LoadDataAsync();
            this.Presenter.IsModified = ismodified;
        }
        /// <summary>
        /// Marshals to the grid's thread, then fills the grid with the toolbar frozen, turns off
        /// the hourglass and enables the ready-to-work buttons.
        /// </summary>
        public void ShowData()
        {
            if (this.mDGVList.InvokeRequired)
            {
                this.mDGVList.Invoke(new MethodInvoker(this.ShowData));
                return;
            }
            this.SetButtonsState(ButtonsModeEnum.UIFreez);
            this.PopulateList();
            this.EnableHourglass(false);            
            this.SetButtonsState(ButtonsModeEnum.ReadyToWork);
        }
        /// <summary>
        /// Walks AllSelectedSettingsSequence in order. Keys found in SelectedSettingsCollection
        /// become enabled rows and the rest become "not accessible" rows. Application.DoEvents lets
        /// clicks such as progress cancel run between items, so the cancel and closing flags are
        /// checked on each pass. Cancel breaks the loop and closing returns at once. With ten keys,
        /// the bar shows 1 of 10 up to 10 of 10.
        /// </summary>
        private void PopulateList()
        {
            this.SetProgressMessage(LanguageResources.GetString("UpdatingConfiguration"));
            this.mDGVList.Rows.Clear();
            this.RowsCollection.Clear();
            double allS = this.Presenter.ReadoutFileWrapper.AllSelectedSettingsSequence.Count;
            Int32 i = 0;
            foreach (string adress in this.Presenter.ReadoutFileWrapper.AllSelectedSettingsSequence)
            {
                if (this.Presenter.CancelationPending == true)
                {
                    break;
                }
                if (this.IsFormClosing)
                {
                    return;
                }

                if (this.Presenter.ReadoutFileWrapper.SelectedSettingsCollection.Contains(adress))
                {
                    var s = this.Presenter.ReadoutFileWrapper.SelectedSettingsCollection[adress];
                    this.AddEnabledSettingLT(s);
                }
                else
                {                    
                    this.AddDisabledSettingLT(adress);
                }
                i++;
                this.SetProgress(i, (int)allS);
                Application.DoEvents();
            }
        }
        /// <summary>
        /// Returns the index just below the first selected row, or 0 when nothing is selected. A
        /// selected row 4 gives 5. Called from another thread, it runs itself on the grid's thread
        /// and hands the result back through the captured local.
        /// </summary>
        public int IndexToInsertAt()
        {
            if (this.mDGVList.InvokeRequired)
            {
                int index = 0;
                this.mDGVList.Invoke(new MethodInvoker(() => { index = this.IndexToInsertAt(); }));
                return index;
            }
            if (this.mDGVList.SelectedRows.Count > 0)
                return this.mDGVList.SelectedRows[0].Index + 1;
            return 0;
        }
        /// <summary>
        /// Called for a setting that is added after loading. It marshals to the grid's thread and
        /// inserts an enabled row at the current insertion point.
        /// </summary>
        public void AddSetting(ISetting setting)
        {
            if (this.mDGVList.InvokeRequired)
            {
                object[] args = { setting };
                this.mDGVList.Invoke(new Action<ISetting>(this.AddSetting), args);
                return;
            }
            this.AddEnabledSettingLT(setting);         
        }
        /// <summary>
        /// A null setting gives the localized "Unknown". Otherwise the setting's column and row are
        /// formatted by OnGetAddressStr.
        /// </summary>
        public string GetAddressStr(ISetting setting)
        {
            if (setting == null)
                return LanguageResources.GetString("Unknown");
            return this.OnGetAddressStr(setting.Column, setting.Row);
        }
        /// <summary>
        /// Inserts the cells at IndexToInsertAt, attaches the context menu and moves the selection
        /// to the new row, so the next insert lands below it. An empty grid therefore fills in
        /// order 0, 1, 2. The new row has no tag yet, so it is found again as the last untagged
        /// row; callers set the tag right after. Exceptions from inserting are swallowed, and the
        /// lookup may then return null.
        /// </summary>
        private DataGridViewRow CreateDGVRow(string address, string group, string name, string value)
        {
            var row = new object[] { address, group, name, value };
            try
            {
                int index = this.IndexToInsertAt();
                this.mDGVList.Rows.Insert(index, row);
                this.mDGVList.Rows[index].ContextMenuStrip = this.m_MeaContextMenu;
                foreach (DataGridViewRow drow in this.mDGVList.SelectedRows)
                {
                    this.mDGVList.Rows[drow.Index].Selected = false;
                }
                this.mDGVList.Rows[index].Selected = true;
            }
            catch (Exception)
            {
                // ignored
            }
            return this.FindRowWithTag(null);
        }
        
        /// <summary>
        /// Compares tags by reference and keeps the last match, so a null tag finds the last
        /// untagged row.
        /// </summary>
        private DataGridViewRow FindRowWithTag(object tag)
        {
            DataGridViewRow result = null;
            foreach (DataGridViewRow row in this.mDGVList.Rows)
            {
                if (tag == row.Tag)
                    result = row;
            }
            return result;
        }
        /// <summary>
        /// The address is "row:column". For "12:3", row 12 and column 3 are passed as column 3 and
        /// row 12, which gives "003.012". Strings that do not split into exactly two parts are
        /// skipped, and non-numeric parts make Convert.ToInt32 throw. If an indexed row already has
        /// the same key, the inserted grid row stays but is neither styled nor indexed.
        /// </summary>
        private void AddDisabledSettingLT(string adress)
        {
            if (adress == null)
                return;
            var split = adress.Split(':');
            if (split.Length != 2)
                return;
            var row = this.CreateDGVRow(this.OnGetAddressStr(Convert.ToInt32(split[1]), Convert.ToInt32(split[0])), "-", "-", LanguageResources.GetString("NotAccesible"));
            if (row == null)
                return;
            row.Tag = adress;
            if (this.RowsCollection.Contains(row))
                return;
            row.DefaultCellStyle = DataGridViewStyleHelper.GetStyle(Document.RowStyle.Disabled);
            this.RowsCollection.Add(row);
        }
        
        /// <summary>
        /// The row's tag is the setting itself. The row is indexed before UpdateRowStyle because
        /// that method finds rows only through RowsCollection. New rows start with the NotReaded
        /// style on their value cell.
        /// </summary>
        private void AddEnabledSettingLT(ISetting setting)
        {
            if (setting == null)
                return;
            var row = this.CreateDGVRow(this.GetAddressStr(setting), this.GetGroupStr(setting), setting.Name, setting.ValuePresentation);
            if (row == null)
                return;
            row.Tag = setting;
            if (this.RowsCollection.Contains(row))
                return;                
            this.RowsCollection.Add(row);
            this.UpdateRowStyle(setting, Document.RowStyle.NotReaded);
        }

        /// <summary>
        /// When enabled, hides the progress panel and restores the toolbar from ButtonsMode.
        /// Otherwise it shows the panel with the message, adding "..." unless theEnd: "Reading"
        /// becomes "Reading...". At the end the bar is filled and marquee becomes blocks; during
        /// work it runs as marquee. Update forces a repaint while the UI thread may be busy.
        /// </summary>
        protected virtual void OnSetViewState(bool enable, string message, bool theEnd)
        {
            this.mToolStripCmds.Enabled = enable;

            if (enable)
            {
                this.mProgressPanel.Hide();
            }
            else
            {
                var label = string.Empty;
                if(string.IsNullOrEmpty(message) == false)
                {
                    label = theEnd ? message : message + "...";
                }
                this.mProgressPanel.Show(label);
                if (theEnd)
                {
                    this.SetProgress(1, 1);
                    if (mProgressPanel.Style == ProgressBarStyle.Marquee)
                    {
                        this.mProgressPanel.Style = ProgressBarStyle.Blocks;
                    }
                }
                else
                    this.mProgressPanel.Style = ProgressBarStyle.Marquee;

                this.EnableHourglass(false);
            }

            if (enable)
            {
                this.SetButtonsState(this.ButtonsMode);
            }
           
            this.Update();
        }

        /// <summary>
        /// Pads both numbers to three digits, column first: column 7 and row 45 give "007.045".
        /// </summary>
        protected virtual string OnGetAddressStr(int column, int row)
        {
            // sloupec, radek
            return string.Format("{0:d3}.{1:d3}", column, row);
        }
        /// <summary>
        /// Uses the parent's name as the group, or an empty string for a setting without a parent.
        /// The setting itself must not be null.
        /// </summary>
        protected virtual string GetGroupStr(ISetting setting)
        {
            if (setting.Parent != null)
                return setting.Parent.Name;
            return string.Empty;
        }
        
        /// <summary>
        /// Sets Save from IsModified, then applies the current mode again, which may set Save once
        /// more.
        /// </summary>
        protected virtual void OnUpdateView()
        {
            this.mTSBSave.Enabled = Presenter.IsModified;
            this.SetButtonsState(this.ButtonsMode);
        }

        /// <summary>
        /// Checks InvokeRequired on the form itself, not the grid, before updating.
        /// </summary>
        public void UpdateView()
        {
            if (this.InvokeRequired)
            {
                this.Invoke(new MethodInvoker(this.UpdateView));
                return;
            }
            this.OnUpdateView();
        }

        /// <summary>
        /// The getter returns null before a presenter exists. The setter ignores a missing
        /// presenter and a value equal to the current one, and otherwise stores the proxy before
        /// calling OnSetFileProxy.
        /// </summary>
        public IFileProxy FileProxy
        {
            get
            {
                if (this.Presenter != null)
                {
                    return this.Presenter.TemplateFileProxy;
                }
                return null;
            }
            set
            {
                if (this.Presenter == null)
                    return;
                if (this.Presenter.TemplateFileProxy == value)
                    return;
                this.Presenter.TemplateFileProxy = value;
                this.OnSetFileProxy(value);
            }
        }

        /// <summary>
        /// Runs only once. The order is: set the proxy, show the hourglass, pass the save-to-log
        /// choice, let the presenter prepare, then start the asynchronous load with the modified
        /// flag cleared. IsTemplateLoaded is set after the load has started, so a later call
        /// returns even while loading is still running.
        /// </summary>
        public void LoadData(IFileProxy proxy)
        {
            if (this.IsTemplateLoaded)
                return;
            
            this.FileProxy = proxy;
            this.EnableHourglass(true);
            this.Presenter.LogMeasurementsToCSV = this.mTSBSaveToLog.Checked;
            this.Presenter.OnLoadData();
            this.ReloadData(false);
            this.IsTemplateLoaded = true;

        }
        
        /// <summary>
        /// In dialog mode the studio is locked with "LockStudioSimple" and the form is shown
        /// modally over the application's active form. The matching unlock happens in
        /// OnFormClosing. Otherwise the form docks into the panel.
        /// </summary>
        public void Show(DockPanel panel)
        {
            if (this.DialogMode)
            {
                Infrastructure.CommandManager.GetCommand("LockStudioSimple").Execute();
                this.ShowDialog(Infrastructure.ServicesManager.Get<IApplicationController>().GetActiveForm());

            }
            else
            {
                base.Show(panel);
            }
           
        }

        /// <summary>
        /// A null manager leaves every text unchanged. Add gets "..." on both its text and its
        /// tooltip because it opens a dialog.
        /// </summary>
        public void ChangeLanguage(IResourceManager rm)
        {
            if (rm == null)
                return;
            this.mTSBSave.Text = rm.GetString("Save");
            this.mTSBAdd.Text = rm.GetString("Add") + "...";
            this.mTSBRemove.Text = rm.GetString("Remove");
            this.mTSBRead.Text = rm.GetString("Read");
            this.mTSBCyclic.Text = rm.GetString("Poll");
            this.mTSBStop.Text = rm.GetString("Stop");
            this.mTSBOptions.Text = rm.GetString("Options");
            this.mTSBAdd.ToolTipText = rm.GetString("Add") + "...";
            this.mDGCAddres.HeaderText = rm.GetString("Address");
            this.mDGCGroup.HeaderText = rm.GetString("Group");
            this.mDGCDescription.HeaderText = rm.GetString("Name");
            this.mDGCValue.HeaderText = rm.GetString("Value");
            this.mProgressPanel.Label = rm.GetString("Loading");
            this.mTSBLogfile.Text = rm.GetString("LogFile");
            this.mTSBSaveToLog.Text = rm.GetString("SaveToLog");
            this.mTSBCopy.Text = rm.GetString("CopyToClipboard");
            this.mTSBUp.Text = rm.GetString("Move&Up");
            this.mTSBDown.Text = rm.GetString("Move&Down");
            this.upToolStripMenuItem.Text = rm.GetString("Move&Up");
            this.downToolStripMenuItem.Text = rm.GetString("Move&Down");
            this.copyToolStripMenuItem.Text = rm.GetString("CopyToClipboard");
            this.iec103TemplateSaving = rm.GetString("iec103TemplateSaving");

        }

        /// <summary>
        /// Marshals to the grid's thread. The argument array follows the delegate's parameter order
        /// of enable, message and theEnd.
        /// </summary>
        public void SetViewState(bool enable, string message, bool theEnd)
        {
            if (this.mDGVList.InvokeRequired)
            {
                object[] args = {enable, message, theEnd};
                this.mDGVList.Invoke(new DelegateRvoidPboolPstringPbool(this.OnSetViewState), args);
                return;
            }
            this.OnSetViewState(enable, message, theEnd);
        }

        /// <summary>
        /// Switches to blocks only when the bar is not a marquee and 0 &lt;= current &lt; maximum,
        /// so 3 of 10 switches it but 1 of 1 does not. The value is written before the maximum.
        /// </summary>
        public void SetProgress(int current, int maximum)
        {
            if ((this.mProgressPanel.Style != ProgressBarStyle.Marquee) && (current >= 0) && (maximum > current))
            {
                this.mProgressPanel.Style = ProgressBarStyle.Blocks;
            }
            this.mProgressPanel.Value = current;
            this.mProgressPanel.Maximum = maximum;
        }
        public void SetProgressMessage(string message)
        {
            this.mProgressPanel.Label = message;
        }
        
        /// <summary>
        /// The printing members answer with no selection, no print document, empty dialogs and
        /// custom printing turned off.
        /// </summary>
        public bool DataSelected
        {
            get { return false; }
        }

        public System.Drawing.Printing.PrintDocument PrintDocument
        {
            get { return null; }
            protected set { }
        }

        public void ShowCustomPrintDialog()
        {
            // empty
        }

        public void ShowCustomPrintPreviewDialog()
        {
            // empty
        }
        public void ShowCustomPageSetupDialog()
        {
            // empty
        }

        public bool CustomPrintEnable
        {
            get { return false; }
        }

        /// <summary>
        /// Routes the interface call to Form.Close, so the checks in OnFormClosing still apply.
        /// </summary>
        void IDocumentView.Close()
        {
            Close();
        }

        /// <summary>
        /// Delete, or the numeric keypad's decimal key, removes the selected rows only while the
        /// Remove button is enabled, so the keyboard follows the toolbar state.
        /// </summary>
        private void OnMeasurementsListKeyUp(object sender, KeyEventArgs e)
        {
            Keys key = e.KeyCode;
            switch (key)
            {
                case Keys.Delete:
                case Keys.Decimal:
                    if (this.mTSBRemove.Enabled)
                    {
                        this.RemoveSelected();
                    }
                    break;
            }
        }



        /// <summary>
        /// Shows the selection dialog with the possible and already selected settings. It goes on
        /// only after OK with a dialog count above zero. The dialog is handed to the presenter, and
        /// the method blocks in WaitForWorkCompletion inside the using block, so the dialog is not
        /// disposed while the add still reads it. The previous cursor is restored afterwards.
        /// </summary>
        private void OnAddClick(object sender, EventArgs e)
        {
            Cursor prev = Cursor.Current;
            Cursor.Current = Cursors.WaitCursor;
            using (DialogSettingsSelection2 dlg = new DialogSettingsSelection2(this.HideGroupColumn, this))
            {
                dlg.SetupData(this.Presenter.ReadoutFileWrapper.PossibleSettingsCollection, this.Presenter.ReadoutFileWrapper.SelectedSettingsCollection);
                bool res = dlg.ShowDialog() == DialogResult.OK;
                bool noItemSelected = dlg.Count > 0;
                if (res && noItemSelected)
                {
                    //editace je prerusena
                    this.SetButtonsState(ButtonsModeEnum.UIFreez);
                    this.Presenter.SettingsSelectionNumber = dlg.Count;
                    this.Presenter.SettingsSelection = dlg;
                    this.Presenter.AddSettingsAsync();
                    this.Presenter.WaitForWorkCompletion();
                }
            }
            Cursor.Current = prev;
        }
        private void OnRemoveClick(object sender, EventArgs e)
        {
            this.RemoveSelected();
        }
        /// <summary>
        /// Sets reading before CyclicRead; true asks the presenter for polling.
        /// </summary>
        private void OnCyclicClick(object sender, EventArgs e)
        {
            reading = true;
            this.CyclicRead(true);
        }
        /// <summary>
        /// Same as Poll, but passes false to ask for a single read.
        /// </summary>
        private void OnReadClick(object sender, EventArgs e)
        {
            reading = true;
            this.CyclicRead(false);
        }        
        private void OnSaveClick(object sender, EventArgs e)
        {
            this.Save();
        }
        /// <summary>
        /// Only asks the presenter to stop asynchronously and clears reading at once. The buttons
        /// are reset when CyclicReadoutStoped is called.
        /// </summary>
        private void OnStopClick(object sender, EventArgs e)
        {
            this.Presenter.StopReadoutAsync();
            reading = false;
        }

        /// <summary>
        /// Opens the log file settings modally. IsModified can only be raised here, when the dialog
        /// reports a change, and the ready-to-work buttons are applied afterwards.
        /// </summary>
        private void OnLogFileClick(object sender, EventArgs e)
        {
            using (LogFileProperties d = new LogFileProperties(this, this.Presenter.LogFileConfiguration))
            {
                d.ShowDialog(this);
                this.Presenter.IsModified = this.Presenter.IsModified || d.isChanged;
                this.SetButtonsState(ButtonsModeEnum.ReadyToWork);
            }
        }

        /// <summary>
        /// Toggles the check by hand. LoadData, CyclicRead and Save copy it to the presenter's
        /// LogMeasurementsToCSV.
        /// </summary>
        private void OnSaveToLogClick(object sender, EventArgs e)
        {
            this.mTSBSaveToLog.Checked = !(this.mTSBSaveToLog.Checked);
        }
        /// <summary>
        /// Ignored while closing. Running work is cancelled and the label reads "Aborting...". An
        /// open file with no work simply returns to the grid. With no open file the form closes.
        /// </summary>
        private void OnProgressCancel(object sender, EventArgs e)
        {
            if (this.IsFormClosing)
            {
                return;
            }
            if (this.Presenter.IsWorking)
            {
                this.Presenter.CancelCurrentWork();
                this.SetProgressMessage(LanguageResources.GetString("Aborting") + "...");
            }
            else if (this.Presenter.ReadoutFileWrapper.IsOpened())
            {
                this.SetViewState(true, null, true);
                this.SetButtonsState(ButtonsModeEnum.ReadyToWork);
                return;
            }
            else
            {
                this.Close();
            }
            this.EnableHourglass(false);
        }
        
        /// <summary>
        /// Updates only the selection-dependent buttons; the other toolbar items keep their state.
        /// </summary>
        private void OnSelectionChanged(object sender, EventArgs e)
        {
            SetButtonsState(ButtonsModeEnum.ItemSelected);
        }
        /// <summary>
        /// ReadoutStarting freezes the toolbar and clears the selection before the lock check. A
        /// refused check, or a presenter that does not start, switches to ReadoutStoped, which also
        /// clears reading. Only a failed start releases LockCommunication here.
        /// </summary>
        private void CyclicRead(bool cyclic)
        {
            SetButtonsState(ButtonsModeEnum.ReadoutStarting);
            if (CheckCommunicationLock() == false)
            {
                SetButtonsState(ButtonsModeEnum.ReadoutStoped);
                return;
            }    
            this.Presenter.LogMeasurementsToCSV = mTSBSaveToLog.Checked;
            if (this.Presenter.CyclicReadoutAsync(cyclic))
            {
                this.SetButtonsState(ButtonsModeEnum.ReadoutStarted);
            }
            else
            {
                this.SetButtonsState(ButtonsModeEnum.ReadoutStoped);
                this.Presenter.LockCommunication = false;
            }
           
        }
        /// <summary>
        /// Restores the ready-to-work buttons after an add.
        /// </summary>
        public void AddingFinish()
        {
            SetButtonsState(ButtonsModeEnum.ReadyToWork);
        }
        public void StopCheckingModification()
        {
            StopedCheckingModification = true;
        }
        /// <summary>
        /// Returns true at once when checks are off or nothing is modified, and brings the form to
        /// the front before prompting. For a read-only file, OK (Cancel is the default) discards
        /// the changes, turns off further checks, and stops the readout and waits. For a writable
        /// file, Yes stops and waits before saving and waits again, so the save does not overlap
        /// the readout; No only stops and waits. Cancel returns false and vetoes the close.
        /// </summary>
        public bool CheckModification()
        {
            if (StopedCheckingModification)
            {
                return true;
            }
            if (!this.Presenter.IsModified)
            {                
                return true;
            }
            Activate();
            bool res = true;
            if (this.Presenter.TemplateFileProxy.FileIsReadOnly)
            {
                DialogResult dr = StudioMessageBox.Show(String.Format("{0}\n{1}\n{2}", LanguageResources.GetString("TheFollowingFileIsReadOnly"), this.Presenter.TemplateFileProxy.Path, LanguageResources.GetString("ChangesWillBeLostWouldYouLikeToContinue")), LanguageResources.GetString("Warning"), MessageBoxButtons.OKCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2);
                switch (dr)
                {
                    case DialogResult.OK:
                        res = true;
                        this.StopedCheckingModification = true;
                        this.Presenter.StopReadoutAsync();
                        this.Presenter.WaitForWorkCompletion();
                        break;
                    case DialogResult.Cancel:
                        res = false;
                        break;

                }
            }
            else
            {
                System.Windows.Forms.DialogResult dr = StudioMessageBox.Show(String.Format("{0}: {1}?", LanguageResources.GetString("SaveChanges"), this.Presenter.TemplateFileProxy.Name), LanguageResources.GetString("Warning"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button3);
                switch (dr)
                {
                    case DialogResult.Yes:
                        res = true;
                        this.Presenter.StopReadoutAsync();
                        this.Presenter.WaitForWorkCompletion();
                        this.Presenter.SaveDataAsync();
                        this.Presenter.WaitForWorkCompletion();
                        break;
                    case DialogResult.No:
                        res = true;
                        this.Presenter.StopReadoutAsync();
                        this.Presenter.WaitForWorkCompletion();
                        break;
                    case DialogResult.Cancel:
                        res = false;
                        break;

                }
            }

            return res;
        }
        /// <summary>
        /// Always returns false.
        /// </summary>
        public bool SaveModifications()
        {
            return false;
        }
        /// <summary>
        /// Marshals through the toolbar's thread, releases LockCommunication so a new readout
        /// passes CheckCommunicationLock, then applies ReadoutStoped.
        /// </summary>
        public void CyclicReadoutStoped()
        {
            if (mToolStripCmds.InvokeRequired)
            {
                mToolStripCmds.Invoke(new MethodInvoker(CyclicReadoutStoped));
                return;
            }
            Presenter.LockCommunication = false;
            this.SetButtonsState(ButtonsModeEnum.ReadoutStoped);
        }
        /// <summary>
        /// Ignores a null setting and settings whose row was never indexed. Only the value cell is
        /// restyled. The text is refreshed from ValuePresentation only for the Readed style, so
        /// other styles keep the last value shown.
        /// </summary>
        public void UpdateRowStyle(ISetting setting, Document.RowStyle style)
        {
            if (setting == null)
                return;
            if (this.mDGVList.InvokeRequired)
            {
                this.mDGVList.Invoke(new DelegateRvoidPISettingPRowStyle(this.UpdateRowStyle), new object[]{setting, style});
                return;
            }
            var row = this.GetCollectedRow(setting);
            if (row == null) 
                return;
            var cell = row.Cells[DocumentReadout.ValueCollumnName];
            if (cell == null) 
                return;
            cell.Style = DataGridViewStyleHelper.GetStyle(style);
            if(style == Document.RowStyle.Readed)
            {
                cell.Value = setting.ValuePresentation;
            }
        }

        /// <summary>
        /// Does nothing until a presenter and its file wrapper exist, and marshals through the
        /// toolbar's thread. anyRowSelected is true when the grid has any row, and Read and Poll
        /// also need at least one selected setting. ReadoutStoped clears reading first so copy and
        /// move can come back. ReadoutStarting and UIFreez only disable the strip, while DataLoad
        /// also turns items off but leaves Stop enabled. checkIfFirstOrLast runs after every mode.
        /// </summary>
        protected virtual void SetButtonsState(ButtonsModeEnum mode)
        {
            if (Presenter == null)
                return;
            if (Presenter.ReadoutFileWrapper == null)
                return;
            if (mToolStripCmds.InvokeRequired)
            {
                object[] args = {mode};
                mToolStripCmds.Invoke(new Action<ButtonsModeEnum>(SetButtonsState), args);
                return;
            }
            ButtonsMode = mode;
            bool anySelected = Presenter.ReadoutFileWrapper.SelectedSettingsCollection.Count > 0;
            bool anyRowSelected = mDGVList.RowCount > 0;
            bool anyItemSelected = mDGVList.SelectedRows.Count > 0;
            bool singleRowSelected = mDGVList.SelectedRows.Count == 1;
            switch (mode)
            {
                case ButtonsModeEnum.ReadoutStoped:
                    reading = false;
                    mToolStripCmds.Enabled = true;
                    mTSBSave.Enabled = Presenter.IsModified;
                    mTSBAdd.Enabled = true;
                    mTSBRemove.Enabled = anyItemSelected;
                    mTSBRead.Enabled = anyRowSelected & anySelected;
                    mTSBCyclic.Enabled = anyRowSelected & anySelected;
                    mTSBCopy.Enabled = singleRowSelected && !reading;
                    mTSBDown.Enabled = singleRowSelected && !reading;
                    mTSBUp.Enabled = singleRowSelected && !reading;
                    mTSBStop.Enabled = false;
                    mTSBOptions.Enabled = true;
                    mTSBLogfile.Enabled = true;
                    mTSBSaveToLog.Enabled = true;
                    break;
                case ButtonsModeEnum.ReadoutStarted:
                    mToolStripCmds.Enabled = true;
                    mTSBSave.Enabled = false;
                    mTSBAdd.Enabled = false;
                    mTSBRead.Enabled = false;
                    mTSBRemove.Enabled = false;
                    mTSBCyclic.Enabled = false;
                    mTSBOptions.Enabled = false;
                    mTSBStop.Enabled = true;
                    mTSBLogfile.Enabled = false;
                    mTSBSaveToLog.Enabled = false;
                    mTSBUp.Enabled = false;
                    mTSBDown.Enabled = false;
                    mTSBCopy.Enabled = false;
                    break;
                case ButtonsModeEnum.ReadoutStarting:
                    mToolStripCmds.Enabled = false; //prevent user from clicking buttons
                    mDGVList.ClearSelection();

                    break;
                case ButtonsModeEnum.UIFreez:
                    mToolStripCmds.Enabled = false; //prevent user from clicking buttons
        
                    break;

                case ButtonsModeEnum.DataLoad:
                    mToolStripCmds.Enabled = false; //prevent user from clicking buttons
                    mTSBSave.Enabled = false;
                    mTSBAdd.Enabled = false;
                    mTSBRead.Enabled = false;
                    mTSBRemove.Enabled = false;
                    mTSBCyclic.Enabled = false;
                    mTSBOptions.Enabled = false;
                    mTSBStop.Enabled = true;
                    mTSBLogfile.Enabled = false;
                    mTSBSaveToLog.Enabled = false;
                    mTSBUp.Enabled = false;
                    mTSBDown.Enabled = false;
                    mTSBCopy.Enabled = false;
                    break;
                case ButtonsModeEnum.ReadyToWork:
                    mToolStripCmds.Enabled = true; 
                    mTSBSave.Enabled = Presenter.IsModified;
                    mTSBAdd.Enabled = true;
                    mTSBRemove.Enabled = anyItemSelected;
                    mTSBRead.Enabled = anyRowSelected & anySelected;
                    mTSBCyclic.Enabled = anyRowSelected & anySelected;
                    mTSBCopy.Enabled = singleRowSelected && !reading;
                    mTSBDown.Enabled = singleRowSelected && !reading;
                    mTSBUp.Enabled = singleRowSelected && !reading;
                    mTSBStop.Enabled = false;
                    mTSBOptions.Enabled = true;
                    mTSBLogfile.Enabled = true;
                    mTSBSaveToLog.Enabled = true;
                    break;
                case ButtonsModeEnum.ItemSelected:
                    mTSBRemove.Enabled = anyItemSelected && !reading;
                    mTSBSave.Enabled = Presenter.IsModified && !reading;
                    mTSBCopy.Enabled = singleRowSelected && !reading;
                    mTSBDown.Enabled = singleRowSelected && !reading;
                    mTSBUp.Enabled = singleRowSelected && !reading;
                    break;
            }
            checkIfFirstOrLast();
        }
        /// <summary>
        /// While the presenter holds LockCommunication, an error box is shown over this form and
        /// false is returned.
        /// </summary>
        private bool CheckCommunicationLock()
        {
            if (this.Presenter.LockCommunication == true)
            {
                StudioMessageBox.Show(this, LanguageResources.GetString("OnlyOneReadoutAtTime"),LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
            return true;
        }
        /// <summary>
        /// SelectedRows is copied first because removing rows changes the selection during
        /// enumeration. Setting rows are removed from SelectedSettingsCollection and from the
        /// sequence by their key. Address rows are removed from the sequence by the address string,
        /// and an untagged row gives an empty string, so it only leaves the grid. Each row also
        /// leaves RowsCollection and the grid, and the document becomes modified.
        /// </summary>
        private void RemoveSelected()
        {
            if (this.mDGVList.SelectedRows.Count <= 0)
            {
                return;
            }
            this.SetButtonsState(ButtonsModeEnum.UIFreez);
            List<DataGridViewRow> rows = new List<DataGridViewRow>();
            foreach (DataGridViewRow drow in mDGVList.SelectedRows)
            {
                rows.Add(drow);
            }
                   
            foreach (var drow in rows)
            {
                ISetting setting = drow.Tag as ISetting;
                if (setting != null && Presenter.ReadoutFileWrapper.SelectedSettingsCollection.Contains(setting))
                {
                    string settingkey = Presenter.ReadoutFileWrapper.SelectedSettingsCollection.SettingItemKey(setting);
                    Presenter.ReadoutFileWrapper.SelectedSettingsCollection.Remove(setting);
                    Presenter.ReadoutFileWrapper.AllSelectedSettingsSequence.Remove(settingkey);
                }
                else
                {
                    string adress = Convert.ToString(drow.Tag);
                    if (adress != "" && Presenter.ReadoutFileWrapper.AllSelectedSettingsSequence.Contains(adress))
                    {
                        Presenter.ReadoutFileWrapper.AllSelectedSettingsSequence.Remove(adress);
                    }
                }
                RowsCollection.Remove(drow);
                mDGVList.Rows.Remove(drow);
            }
            if (rows.Count > 0)
            {
                this.Presenter.IsModified = true;
            }
            rows.Clear();
            this.SetButtonsState(ButtonsModeEnum.ReadyToWork);
        }
        /// <summary>
        /// Does nothing without a presenter. A read-only template only shows a warning that changes
        /// cannot be saved. Otherwise the save-to-log choice is passed on and an asynchronous save
        /// starts.
        /// </summary>
        private void Save()
        {
            if (Presenter == null)
                return;
            if (Presenter.TemplateFileProxy.FileIsReadOnly)
            {
                DialogResult dr = StudioMessageBox.Show(String.Format("{0}\n{1}\n{2}", LanguageResources.GetString("TheFollowingFileIsReadOnly"), Presenter.TemplateFileProxy.Path, LanguageResources.GetString("ChangesCanNotBeSaved")), LanguageResources.GetString("Warning"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            else
            {
                Presenter.LogMeasurementsToCSV = mTSBSaveToLog.Checked;
                Presenter.SaveDataAsync();
            }
        }

        /// <summary>
        /// Restores last form position and form size
        /// </summary>
        private void RestorePositionAndSize()
        {
            // The stored position is relative to the screen of the application's active form. Any
            // exception stops the restore and keeps whatever was already applied.
            try
            {
                Size formSize = Settings.Default.MeaFormSize;
                Point formLocation = Settings.Default.MeaFormPosition;
                Screen currScreen = Screen.FromHandle(ServicesManager.Get<IApplicationController>().GetActiveForm().Handle);
                //In case of parameters corrupted while saving
                if (formSize.Width > 0 && formSize.Height > 0)
                {
                    this.Size = formSize;
                }

				//Set Location an Size
                
                if (formLocation.X < HorizontalMargin)
                {
                    formLocation.X = HorizontalMargin;
                }
                
                // The clamp happens before the screen origin is added. A stored (40, 300) on a
                // screen whose origin is (1920, 0) becomes (2020, 300).
                formLocation.X = formLocation.X + currScreen.Bounds.X;                
                
                if (formLocation.Y < VerticalMargin)
                {
                    formLocation.Y = VerticalMargin;
                }

                formLocation.Y = formLocation.Y + currScreen.Bounds.Y;
                // Caps the size at the screen size minus both margins, so the restored form fits
                // between them.
                if(formSize.Height > currScreen.Bounds.Height - VerticalMargin*2 )
                {
                    formSize.Height = currScreen.Bounds.Height - VerticalMargin*2 ;
                }
                if(formSize.Width > currScreen.Bounds.Width - HorizontalMargin*2 )
                {
                    formSize.Width = currScreen.Bounds.Width - HorizontalMargin*2 ;
                }

                // Manual is needed for Location to take effect instead of the designer's
                // CenterParent.
                this.StartPosition = FormStartPosition.Manual;
                this.Location = formLocation;
                this.Size = formSize;
            }
            catch (Exception)
            {
                return;
            }

        }

        /// <summary>
        /// Saves current form position and form size
        /// </summary>
        private void SavePositionAndSize()
        {
            Screen currScreen = Screen.FromHandle(this.Handle);
            Screen appScreen = Screen.FromHandle(Studio.Infrastructure.ServicesManager.Get<Studio.Infrastructure.IApplicationController>().GetActiveForm().Handle);
            Point formLocation;
            // If screens are beside, don't save it because next openig of measurementform 
            // would be beside of screen.
            if (currScreen.WorkingArea != appScreen.WorkingArea)
            {
                formLocation = new Point(HorizontalMargin, VerticalMargin);
            }
            else
            {
                // The location is stored relative to its screen's origin: a form at (2100, 50) on
                // a screen starting at x 1920 stores (180, 50), which the restore adds back.
                int xpos = this.Location.X - currScreen.Bounds.X;
                int ypos = this.Location.Y - currScreen.Bounds.Y;
                formLocation = new Point(xpos, ypos);
            }
                
            Settings.Default.MeaFormSize = this.Size;
            Settings.Default.MeaFormPosition = formLocation;
            // Persists the user settings, so the next form restores this size and position.
            Settings.Default.Save();

        }
        /// <summary>
        /// Only disables, never enables. With one selected row, the first row turns off Up and menu
        /// item 0, and the last row turns off Down and menu item 1. Callers set the enabled state
        /// first.
        /// </summary>
        private void checkIfFirstOrLast()
        {
            if (mDGVList.SelectedRows.Count == 1) {
                var row = mDGVList.SelectedRows[0];
                if (row.Index == 0)
                {
                    mTSBUp.Enabled = false;
                    m_MeaContextMenu.Items[0].Enabled = false;
                }
                else if (row.Index == mDGVList.Rows.Count - 1)
                {
                    mTSBDown.Enabled = false;
                    m_MeaContextMenu.Items[1].Enabled = false;
                }
            }
        }
        
        /// <summary>
        /// While reading, the move and copy items are disabled. Otherwise they are enabled exactly
        /// when one row is selected, and the ends of the list then disable moving past them.
        /// </summary>
        private void m_MeaContextMenu_Opening(object sender, CancelEventArgs e)
        {
            if (this.reading)
            {
                this.m_MeaContextMenu.Items[0].Enabled = false;
                this.m_MeaContextMenu.Items[1].Enabled = false;
                this.m_MeaContextMenu.Items[3].Enabled = false;
                return;
            }
            if(mDGVList.SelectedRows.Count != 1)
            {
                this.m_MeaContextMenu.Items[0].Enabled = false;
                this.m_MeaContextMenu.Items[1].Enabled = false;
                this.m_MeaContextMenu.Items[3].Enabled = false;
            }
            else
            {
                this.m_MeaContextMenu.Items[0].Enabled = true;
                this.m_MeaContextMenu.Items[1].Enabled = true;
                this.m_MeaContextMenu.Items[3].Enabled = true;
            }
            checkIfFirstOrLast();
        }

        /// <summary>
        /// Moves the row and its sequence entry together at the same index, which keeps the grid
        /// and AllSelectedSettingsSequence in the same order. With row 3 selected, both are removed
        /// at 3 and inserted at 2. The document becomes modified and only the moved row stays
        /// selected.
        /// </summary>
        private void upToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (this.mDGVList.Rows.Count < 2)
                return;

            var ind = mDGVList.SelectedRows[0].Index;
            if (ind == mDGVList.Rows[0].Index)
                return;
            var row = mDGVList.Rows[ind];
            mDGVList.Rows.RemoveAt(ind);
            var selRow = Presenter.ReadoutFileWrapper.AllSelectedSettingsSequence[ind];
            Presenter.ReadoutFileWrapper.AllSelectedSettingsSequence.RemoveAt(ind);
            ind--;
            mDGVList.Rows.Insert(ind, row);
            Presenter.ReadoutFileWrapper.AllSelectedSettingsSequence.Insert(ind, selRow);
            
            foreach (DataGridViewRow drow in this.mDGVList.SelectedRows)
            {
                this.mDGVList.Rows[drow.Index].Selected = false;
            }
            this.Presenter.IsModified = true;
            this.mDGVList.Rows[ind].Selected = true;
        }

        /// <summary>
        /// Mirrors moving up. Row 3 is removed at 3 and reinserted at 4 in both the grid and the
        /// sequence. The last row is left in place.
        /// </summary>
        private void downToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (this.mDGVList.Rows.Count < 2)
                return;
            var ind = mDGVList.SelectedRows[0].Index;
            if (ind == mDGVList.Rows[mDGVList.Rows.Count-1].Index)
                return;
            var row = mDGVList.Rows[ind];
            mDGVList.Rows.RemoveAt(ind);
            var selRow = Presenter.ReadoutFileWrapper.AllSelectedSettingsSequence[ind];
            Presenter.ReadoutFileWrapper.AllSelectedSettingsSequence.RemoveAt(ind);
            ind++;
            mDGVList.Rows.Insert(ind, row);
            Presenter.ReadoutFileWrapper.AllSelectedSettingsSequence.Insert(ind, selRow);
            foreach (DataGridViewRow drow in this.mDGVList.SelectedRows)
            {
                this.mDGVList.Rows[drow.Index].Selected = false;
            }
            this.Presenter.IsModified = true;
            this.mDGVList.Rows[ind].Selected = true;
        }

        /// <summary>
        /// Returns when more than two rows are selected; otherwise it copies SelectedRows[0]. The
        /// cells are joined by tabs in column order, such as "003.012\tGroup\tName\t42", and a null
        /// cell value adds an empty field.
        /// </summary>
        private void copyToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if(mDGVList.SelectedRows.Count > 2)
            {
                return;
            }
            Clipboard.Clear();
            var row = mDGVList.SelectedRows[0];
            string data = "";
            foreach(DataGridViewCell cell in row.Cells)
            {
                if(data != "")
                {
                    data += '\t';
                }
                data += string.Format("{0}", cell.Value);
            }
            Clipboard.SetText(data);
        }

        #endregion

        #region Protected Members

        /// <summary>
        /// Exceptions from disposing the components and from the base class are swallowed. The base
        /// dispose runs in finally, so it runs even when disposing the components fails.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing)
                {
                    if (this.components != null)
                    {
                        this.components.Dispose();
                    }
                }
            }
            catch (Exception)
            {
                // ignored
            }
            finally
            {
                try
                {
                    base.Dispose(disposing);
                }
                catch (Exception)
                {
                    // ignored
                }
            }
        }

        #endregion

        #region Designer Generated Code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DocumentReadout));
            this.mToolStripCmds = new System.Windows.Forms.ToolStrip();
            this.mProgressPanel = new Studio.View.Controls.UCProgressPanel();
            this.toolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.mDGVList = new System.Windows.Forms.DataGridView();
            this.mDGCAddres = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mDGCGroup = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mDGCDescription = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mDGCValue = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.m_MeaContextMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.upToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.downToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem1 = new System.Windows.Forms.ToolStripSeparator();
            this.copyToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mTSBAdd = new System.Windows.Forms.ToolStripButton();
            this.mTSBRemove = new System.Windows.Forms.ToolStripButton();
            this.mTSBUp = new System.Windows.Forms.ToolStripButton();
            this.mTSBDown = new System.Windows.Forms.ToolStripButton();
            this.mTSBCopy = new System.Windows.Forms.ToolStripButton();
            this.mTSBSave = new System.Windows.Forms.ToolStripButton();
            this.mTSBRead = new System.Windows.Forms.ToolStripButton();
            this.mTSBCyclic = new System.Windows.Forms.ToolStripButton();
            this.mTSBStop = new System.Windows.Forms.ToolStripButton();
            this.mTSBOptions = new System.Windows.Forms.ToolStripDropDownButton();
            this.mTSBLogfile = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.mTSBSaveToLog = new System.Windows.Forms.ToolStripMenuItem();
            this.mToolStripCmds.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mDGVList)).BeginInit();
            this.m_MeaContextMenu.SuspendLayout();
            this.SuspendLayout();
            // 
            // mToolStripCmds
            // 
            this.mToolStripCmds.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.mToolStripCmds.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mTSBAdd,
            this.mTSBRemove,
            this.toolStripSeparator5,
            this.mTSBUp,
            this.mTSBDown,
            this.mTSBCopy,
            this.toolStripSeparator1,
            this.mTSBSave,
            this.toolStripSeparator2,
            this.mTSBRead,
            this.mTSBCyclic,
            this.mTSBStop,
            this.toolStripSeparator3,
            this.mTSBOptions});
            this.mToolStripCmds.Location = new System.Drawing.Point(0, 0);
            this.mToolStripCmds.Name = "mToolStripCmds";
            this.mToolStripCmds.Size = new System.Drawing.Size(779, 27);
            this.mToolStripCmds.TabIndex = 0;
            this.mToolStripCmds.TabStop = true;
            this.mToolStripCmds.Text = "Commands";
            // 
            // toolStripSeparator5
            // 
            this.toolStripSeparator5.Name = "toolStripSeparator5";
            this.toolStripSeparator5.Size = new System.Drawing.Size(6, 27);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 27);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(6, 27);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(6, 27);
            // 
            // mDGVList
            // 
            this.mDGVList.AllowUserToAddRows = false;
            this.mDGVList.AllowUserToDeleteRows = false;
            this.mDGVList.AllowUserToResizeRows = false;
            this.mDGVList.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells;
            this.mDGVList.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells;
            this.mDGVList.BackgroundColor = System.Drawing.Color.White;
            this.mDGVList.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.mDGVList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.mDGVList.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.mDGCAddres,
            this.mDGCGroup,
            this.mDGCDescription,
            this.mDGCValue});
            this.mDGVList.ContextMenuStrip = null;
            this.mDGVList.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mDGVList.Location = new System.Drawing.Point(0, 27);
            this.mDGVList.Margin = new System.Windows.Forms.Padding(4);
            this.mDGVList.Name = "mDGVList";
            this.mDGVList.RowHeadersVisible = false;
            this.mDGVList.RowTemplate.Height = 24;
            this.mDGVList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.mDGVList.Size = new System.Drawing.Size(779, 316);
            this.mDGVList.StandardTab = true;
            this.mDGVList.TabIndex = 1;
            this.mDGVList.SelectionChanged += new System.EventHandler(this.OnSelectionChanged);
            this.mDGVList.KeyUp += new System.Windows.Forms.KeyEventHandler(this.OnMeasurementsListKeyUp);
            // 
            // mDGCAddres
            // 
            this.mDGCAddres.HeaderText = "Address";
            this.mDGCAddres.Name = "mDGCAddres";
            this.mDGCAddres.ReadOnly = true;
            this.mDGCAddres.Width = 81;
            // 
            // mDGCGroup
            // 
            this.mDGCGroup.HeaderText = "Group";
            this.mDGCGroup.Name = "mDGCGroup";
            this.mDGCGroup.ReadOnly = true;
            this.mDGCGroup.Width = 71;
            // 
            // mDGCDescription
            // 
            this.mDGCDescription.HeaderText = "Name";
            this.mDGCDescription.Name = "mDGCDescription";
            this.mDGCDescription.ReadOnly = true;
            this.mDGCDescription.Width = 68;
            // 
            // mDGCValue
            // 
            this.mDGCValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.mDGCValue.HeaderText = "ActiveValue";
            this.mDGCValue.Name = DocumentReadout.ValueCollumnName;
            this.mDGCValue.ReadOnly = true;
            this.mDGCValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // m_MeaContextMenu
            // 
            this.m_MeaContextMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.upToolStripMenuItem,
            this.downToolStripMenuItem,
            this.toolStripMenuItem1,
            this.copyToolStripMenuItem});
            this.m_MeaContextMenu.Name = "m_MeaContextMenu";
            this.m_MeaContextMenu.Size = new System.Drawing.Size(153, 104);
            this.m_MeaContextMenu.Opening += new System.ComponentModel.CancelEventHandler(this.m_MeaContextMenu_Opening);
            // 
            // mProgressPanel
            // 
            this.mProgressPanel.BackColor = System.Drawing.Color.Transparent;
            this.mProgressPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mProgressPanel.Label = "Loading";
            this.mProgressPanel.Location = new System.Drawing.Point(0, 27);
            this.mProgressPanel.Margin = new System.Windows.Forms.Padding(5);
            this.mProgressPanel.Maximum = 100;
            this.mProgressPanel.Name = "mProgressPanel";
            this.mProgressPanel.Size = new System.Drawing.Size(779, 316);
            this.mProgressPanel.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
            this.mProgressPanel.TabIndex = 3;
            this.mProgressPanel.TabStop = false;
            this.mProgressPanel.Value = 0;
            this.mProgressPanel.Visible = false;
            this.mProgressPanel.Cancel += new System.EventHandler(this.OnProgressCancel);
            // 
            // toolStripMenuItem1
            // 
            this.toolStripMenuItem1.Name = "toolStripMenuItem1";
            this.toolStripMenuItem1.Size = new System.Drawing.Size(114, 6);
            // 
            // upToolStripMenuItem
            // 
            this.upToolStripMenuItem.Image = global::Studio.View.Module.Document.Properties.Resources.UpArrowLongBlue;
            this.upToolStripMenuItem.Name = "upToolStripMenuItem";
            this.upToolStripMenuItem.Size = new System.Drawing.Size(152, 24);
            this.upToolStripMenuItem.Text = "Up";
            this.upToolStripMenuItem.Click += new System.EventHandler(this.upToolStripMenuItem_Click);
            // 
            // downToolStripMenuItem
            // 
            this.downToolStripMenuItem.Image = global::Studio.View.Module.Document.Properties.Resources.DownArrowLongBlue;
            this.downToolStripMenuItem.Name = "downToolStripMenuItem";
            this.downToolStripMenuItem.Size = new System.Drawing.Size(152, 24);
            this.downToolStripMenuItem.Text = "Down";
            this.downToolStripMenuItem.Click += new System.EventHandler(this.downToolStripMenuItem_Click);
            // 
            // copyToolStripMenuItem
            // 
            this.copyToolStripMenuItem.Image = global::Studio.View.Module.Document.Properties.Resources.CopyHS;
            this.copyToolStripMenuItem.Name = "copyToolStripMenuItem";
            this.copyToolStripMenuItem.Size = new System.Drawing.Size(117, 24);
            this.copyToolStripMenuItem.Text = "Copy";
            this.copyToolStripMenuItem.Click += new System.EventHandler(this.copyToolStripMenuItem_Click);
            // 
            // mTSBAdd
            // 
            this.mTSBAdd.Enabled = false;
            this.mTSBAdd.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mTSBAdd.Image = global::Studio.View.Module.Document.Properties.Resources.AddTableHS;
            this.mTSBAdd.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBAdd.Name = "mTSBAdd";
            this.mTSBAdd.Size = new System.Drawing.Size(176, 24);
            this.mTSBAdd.Text = "Add Measurement...";
            this.mTSBAdd.ToolTipText = "Add...";
            this.mTSBAdd.Click += new System.EventHandler(this.OnAddClick);
            // 
            // mTSBRemove
            // 
            this.mTSBRemove.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.mTSBRemove.Image = global::Studio.View.Module.Document.Properties.Resources.DeleteHS;
            this.mTSBRemove.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBRemove.Name = "mTSBRemove";
            this.mTSBRemove.Size = new System.Drawing.Size(23, 24);
            this.mTSBRemove.Text = "Remove";
            this.mTSBRemove.Click += new System.EventHandler(this.OnRemoveClick);
            // 
            // mTSBUp
            // 
            this.mTSBUp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.mTSBUp.Enabled = false;
            this.mTSBUp.Image = global::Studio.View.Module.Document.Properties.Resources.UpArrowLongBlue;
            this.mTSBUp.ImageTransparentColor = System.Drawing.Color.White;
            this.mTSBUp.Name = "mTSBUp";
            this.mTSBUp.Size = new System.Drawing.Size(23, 24);
            this.mTSBUp.Text = "Up";
            this.mTSBUp.Click += new System.EventHandler(this.upToolStripMenuItem_Click);
            // 
            // mTSBDown
            // 
            this.mTSBDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.mTSBDown.Enabled = false;
            this.mTSBDown.Image = global::Studio.View.Module.Document.Properties.Resources.DownArrowLongBlue;
            this.mTSBDown.ImageTransparentColor = System.Drawing.Color.White;
            this.mTSBDown.Name = "mTSBDown";
            this.mTSBDown.Size = new System.Drawing.Size(23, 24);
            this.mTSBDown.Text = "Down";
            this.mTSBDown.Click += new System.EventHandler(this.downToolStripMenuItem_Click);
            // 
            // mTSBCopy
            // 
            this.mTSBCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.mTSBCopy.Enabled = false;
            this.mTSBCopy.Image = global::Studio.View.Module.Document.Properties.Resources.CopyHS;
            this.mTSBCopy.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBCopy.Name = "mTSBCopy";
            this.mTSBCopy.Size = new System.Drawing.Size(23, 24);
            this.mTSBCopy.Text = "Copy";
            this.mTSBCopy.Click += new System.EventHandler(this.copyToolStripMenuItem_Click);
            // 
            // mTSBSave
            // 
            this.mTSBSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.mTSBSave.Image = global::Studio.View.Module.Document.Properties.Resources.saveHS;
            this.mTSBSave.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBSave.Name = "mTSBSave";
            this.mTSBSave.Size = new System.Drawing.Size(23, 24);
            this.mTSBSave.Text = "Save";
            this.mTSBSave.Click += new System.EventHandler(this.OnSaveClick);
            // 
            // mTSBRead
            // 
            this.mTSBRead.Image = global::Studio.View.Module.Document.Properties.Resources.GoToNextHS;
            this.mTSBRead.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBRead.Name = "mTSBRead";
            this.mTSBRead.Size = new System.Drawing.Size(63, 24);
            this.mTSBRead.Text = "Read";
            this.mTSBRead.Click += new System.EventHandler(this.OnReadClick);
            // 
            // mTSBCyclic
            // 
            this.mTSBCyclic.Image = global::Studio.View.Module.Document.Properties.Resources.RepeatHS;
            this.mTSBCyclic.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBCyclic.Name = "mTSBCyclic";
            this.mTSBCyclic.Size = new System.Drawing.Size(54, 24);
            this.mTSBCyclic.Text = "Poll";
            this.mTSBCyclic.Click += new System.EventHandler(this.OnCyclicClick);
            // 
            // mTSBStop
            // 
            this.mTSBStop.Image = global::Studio.View.Module.Document.Properties.Resources.StopHS;
            this.mTSBStop.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBStop.Name = "mTSBStop";
            this.mTSBStop.Size = new System.Drawing.Size(60, 24);
            this.mTSBStop.Text = "Stop";
            this.mTSBStop.Click += new System.EventHandler(this.OnStopClick);
            // 
            // mTSBOptions
            // 
            this.mTSBOptions.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mTSBLogfile,
            this.toolStripSeparator4,
            this.mTSBSaveToLog});
            this.mTSBOptions.Image = global::Studio.View.Module.Document.Properties.Resources.DocumentEdit;
            this.mTSBOptions.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBOptions.Name = "mTSBOptions";
            this.mTSBOptions.Size = new System.Drawing.Size(90, 24);
            this.mTSBOptions.Text = "Options";
            // 
            // mTSBLogfile
            // 
            this.mTSBLogfile.Image = global::Studio.View.Module.Document.Properties.Resources.TaskHS;
            this.mTSBLogfile.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBLogfile.Name = "mTSBLogfile";
            this.mTSBLogfile.Size = new System.Drawing.Size(153, 24);
            this.mTSBLogfile.Text = "Log File";
            this.mTSBLogfile.Click += new System.EventHandler(this.OnLogFileClick);
            // 
            // toolStripSeparator4
            // 
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            this.toolStripSeparator4.Size = new System.Drawing.Size(150, 6);
            // 
            // mTSBSaveToLog
            // 
            this.mTSBSaveToLog.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.mTSBSaveToLog.Image = ((System.Drawing.Image)(resources.GetObject("mTSBSaveToLog.Image")));
            this.mTSBSaveToLog.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBSaveToLog.Name = "mTSBSaveToLog";
            this.mTSBSaveToLog.Size = new System.Drawing.Size(153, 24);
            this.mTSBSaveToLog.Text = "Save to log";
            this.mTSBSaveToLog.Click += new System.EventHandler(this.OnSaveToLogClick);
            // 
            // DocumentReadout
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 17F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(779, 343);
            this.Controls.Add(this.mProgressPanel);
            this.Controls.Add(this.mDGVList);
            this.Controls.Add(this.mToolStripCmds);
            this.Margin = new System.Windows.Forms.Padding(5, 4, 5, 4);
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(794, 378);
            this.Name = "DocumentReadout";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "DocumentReadout";
            this.mToolStripCmds.ResumeLayout(false);
            this.mToolStripCmds.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mDGVList)).EndInit();
            this.m_MeaContextMenu.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        #region InternalEnums

        /// <summary>
        /// Modes read by SetButtonsState. OpenFromFile and ModifyFile share their values with
        /// UIFreez and ReadyToWork, so passing either selects that same case.
        /// </summary>
        protected enum ButtonsModeEnum
        {
            ReadoutStarting,
            ReadoutStarted,
            ReadoutStoped,
            UIFreez,
            DataLoad,
            ReadyToWork,
            ItemSelected,
            // Names the IEC 103 readout uses: the toolbar frozen while another template file
            // opens, and ready again once the template choice is kept
            OpenFromFile = UIFreez,
            ModifyFile = ReadyToWork
        }
        #endregion
        #region Delegates

        /// <summary>
        /// Signatures given to Control.Invoke. The object[] arguments passed with them must follow
        /// their parameter order.
        /// </summary>
        private delegate void DelegateRvoidPboolPstringPbool(bool param, string message, bool theEnd);
        private delegate void DelegateRvoidPISettingPInt(ISetting setting, Int32 status);
        private delegate void DelegateRvoidPISettingPRowStyle(ISetting setting, Document.RowStyle style);

        #endregion
    }
}
