/*
 * Lists the IEDs found in an SCL file in a grid, so the user can tick which ones to import into
 * the system tree. A presenter is built with this view and the file path. It runs loading,
 * checking, importing and closing through Start(Operation.X), and calls back into AddItem,
 * PerformStep, DisplayData, RefreshData and CheckedItems. Two fields decide whether the Import
 * button is enabled: mImportAllowed, set from the selected tree element in PrepareForImport, and
 * mNumberOfAllCheckedItems, kept by CellValueChanged. A tick is validated against the SCL file
 * before it is committed. Methods that may run off the UI thread re-run themselves through Invoke.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using System.IO;
using System.Data;
using WinFormsUI.Docking;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Settings;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Driver.Iec61850;
using Studio.Logger;
using Studio.View.Library;
using Studio.View.Controls;
using Studio.View.Module.Device;
using Studio.View.Module.Document.Dialogs;
using Studio.View.Module.Device.DeviceWizard;
using Studio.View.Module.Device.OpenDefaultSettingsWizard;
using Studio.Infrastructure;
using Studio.Iec61850Bridge.Interface;
using Studio.View.Module.IEC61850.Properties;

namespace Studio.View.Module.IEC61850
{
    public partial class DocumentImportSCL : DockContent, IDocumentImportExplorerView
    {
        /// <summary>
        /// Created in both constructors from this view and the SCL file path. Every long operation
        /// (load, check, import, close) is requested through its Start method.
        /// </summary>
        private DocumentImportExplorerPresenter mPresenter = null;

        /// <summary>
        /// Indicate if the import action is allowed or not depending on which items are selected in the system tree explorer
        /// </summary>
        private bool mImportAllowed = false;

        /// <summary>
        /// Number of items checked for importation
        /// </summary>
        private int mNumberOfAllCheckedItems = 0;

        /// <summary>
        /// Lets PrepareSelectedItems and PrepareCheckedItems re-run themselves on the UI thread
        /// through Control.Invoke and still hand their list back to the caller.
        /// </summary>
        private delegate List<ISclIed> GetCheckedItemsCallback();

        /// <summary>
        /// The file actually read. Each validation opens a wrapper on this path, and when
        /// mIsTemporary is set, OnClosed deletes its whole directory.
        /// </summary>
        private string mSclFilePath = null;
        /// <summary>
        /// Set only by the three-argument constructor. When present, OnClosed uses it instead of
        /// mSclFilePath to find the entry in the open-files list.
        /// </summary>
        private string mSourceSclFilePath = null;

        /// <summary>
        /// These indices must match the designer's column order: Import 0, Name 1, Type 2,
        /// Manufacturer 3, ModelNumber 4, ConfigVersion 5. AddItem adds cells in the same order,
        /// and ChangeLanguage uses the literals 2, 3 and 5 for the unnamed columns.
        /// </summary>
        private const int IedImportColumnIndex = 0;
        private const int IedNameColumnIndex = 1;
        private const int IedModelNumberColumnIndex = 4;
        /// <summary>
        /// Milliseconds a warning balloon stays up, so 3000 means three seconds.
        /// </summary>
        private const int ToolTipDuration = 3000;

        /// <summary>
        /// Anchored at the start: one uppercase letter, one digit, a literal 4, then one or more
        /// uppercase letters, digits, '?' or '*'. For example "A24B" matches, but "A25B" does not,
        /// because its third character is not 4.
        /// </summary>
        private const string Px40_MODEL_NUMBER = "^[A-Z][0-9]4[A-Z0-9\\?\\*]+";

        /// <summary>
        /// When true, OnClosed recursively deletes the directory holding mSclFilePath.
        /// </summary>
        private bool mIsTemporary = false;

        /// <summary>
        /// Used when the grid reads the file directly. mSourceSclFilePath stays null, so OnClosed
        /// removes the open-files entry for mSclFilePath itself.
        /// </summary>
        public DocumentImportSCL(string sclFilePath)
        {
           mPresenter = new DocumentImportExplorerPresenter(this, sclFilePath);
           mSclFilePath = sclFilePath;
           mImportAllowed = false;

            this.InitializeComponent();
            this.InitializeCustom();
        }

        /// <summary>
        /// sclFilePath is the file to read, and sourceSclFilePath is the one registered as open.
        /// The comparison is an ordinal, case-sensitive string equality, and a null sclFilePath
        /// throws before any field is set.
        /// </summary>
        public DocumentImportSCL(string sclFilePath, string sourceSclFilePath, bool isSclFileTemporary)
        {
            // Keeps the two paths apart. With equal paths and isSclFileTemporary true, OnClosed
            // would delete the directory that holds the source file.
            if (sclFilePath.Equals(sourceSclFilePath))
            {
                throw new ArgumentException("sclFilePath cannot be equal to sourceSclFilePath");
            }
            mSourceSclFilePath = sourceSclFilePath;
            mIsTemporary = isSclFileTemporary;
            mPresenter = new DocumentImportExplorerPresenter(this, sclFilePath);
            mSclFilePath = sclFilePath;
            mImportAllowed = false;

            this.InitializeComponent();
            this.InitializeCustom();
        }

        /// <summary>
        /// Runs after InitializeComponent and overrides some designer settings on the progress
        /// panel.
        /// </summary>
        private void InitializeCustom()
        {
            this.SuspendLayout();
            this.toolStripCommands.Renderer = new RoundLessToolStripRenderer();
            this.progressPanel.SuspendLayout();
            this.progressPanel.Dock = DockStyle.Fill;
            this.progressPanel.Label = LanguageResources.GetString("Loading");
            // The designer's Marquee style is replaced by Blocks. Refresh and Import set Value and
            // Maximum, and PerformStep advances the bar, so the progress has to be visible.
            this.progressPanel.Style = ProgressBarStyle.Blocks;
            // Cancelling from the panel either closes the document or aborts the running
            // operation; see OnProgressCancel.
            this.progressPanel.Cancel += OnProgressCancel;
            this.progressPanel.ResumeLayout();
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Set the title of the current document
        /// </summary>
        /// <param name="title">The title of the current document</param>
        public void SetTitle(string title)
        {
            this.Text = title;
            this.TabText = title;
        }

        /// <summary>
        /// Request the presenter to load the data
        /// </summary>
        public void LoadData()
        {
            // The panel stays visible until the presenter reports completion through DisplayData,
            // which hides it again.
            this.progressPanel.Label = LanguageResources.GetString("Loading") + "...";

            if (this.toolStripCommands.InvokeRequired)
            {
                this.toolStripCommands.Invoke(new MethodInvoker(ShowProgress));
            }
            else
            {
                ShowProgress();
            }
            mPresenter.Start(Operation.Load);
        }

        /// <summary>
        /// Cancel has two meanings. With nothing running, the document simply closes. Otherwise it
        /// stays open, shows "Aborting...", and asks the presenter to stop.
        /// </summary>
        private void OnProgressCancel(object sender, EventArgs e)
        {
            if (!mPresenter.IsWorking)
            {
                Close();
                return;
            }
            this.progressPanel.Label = LanguageResources.GetString("Aborting") + "...";
            mPresenter.Cancel();
        }

        /// <summary>
        /// Enable the toolbar
        /// </summary>
        private void EnableToolbar()
        {
            this.toolStripCommands.Enabled = true;
        }

        /// <summary>
        /// Disable the toolbar
        /// </summary>
        private void DisableToolbar()
        {
            this.toolStripCommands.Enabled = false;
        }

        /// <summary>
        /// Display the progress panel on the current document
        /// </summary>
        private void ShowProgress()
        {
            // Disabling the toolbar keeps Check all, Refresh and Import from starting while an
            // operation runs. Setting Value to Maximum (100 from the designer) shows a full bar
            // during loading.
            DisableToolbar();
            this.progressPanel.BringToFront();
            this.progressPanel.Show();
            this.progressPanel.Value = this.progressPanel.Maximum;
        }

        /// <summary>
        /// Hide the progress panel on the current document
        /// </summary>
        private void HideProgress()
        {
            // Counterpart of ShowProgress. The toolbar is enabled again whenever the panel hides.
            EnableToolbar();
            this.progressPanel.Hide();
        }

        /// <summary>
        /// Uses the panel's own Show(message) overload and leaves the toolbar as it was. After
        /// ShowProgress, the toolbar therefore stays disabled.
        /// </summary>
        public void DisplayError(string message)
        {
           this.progressPanel.Show(message);
        }

        public void DisplayData()
        {
            // Called when the presenter has finished filling the grid. Hiding may need to be
            // marshalled onto the UI thread.
            if (toolStripCommands.InvokeRequired)
            {
                this.toolStripCommands.Invoke(new MethodInvoker(HideProgress));
            }
            else
            {
                HideProgress();
            }
           
        }

        /// <summary>
        /// Hides the other balloon first, so only one warning is visible at a time. The text is
        /// shown once with a 1 ms duration, then again for ToolTipDuration. The position is in this
        /// form's client coordinates. This balloon also carries the "no matching ICD template"
        /// message.
        /// </summary>
        protected void ShowToolTipIedAlreadyExists(string text, Point position)
        {
            toolTipIedWithoutModel.Hide(this);
            toolTipIedAlreadyExists.Show(text, this, position, 1);
            toolTipIedAlreadyExists.Show(text, this, position, ToolTipDuration);
        }

        /// <summary>
        /// Mirror of ShowToolTipIedAlreadyExists for the missing-model warning. It hides the
        /// name-conflict balloon first.
        /// </summary>
        protected void ShowToolTipIedWithoutModel(string text, Point position)
        {
            toolTipIedAlreadyExists.Hide(this);
            toolTipIedWithoutModel.Show(text, this, position, 1);
            toolTipIedWithoutModel.Show(text, this, position, ToolTipDuration);
        }

        /// <summary>
        /// Recolours every row from its IED state and clears ticks on rows that may not be
        /// imported. Rows whose Tag is not an ISclIed are left untouched.
        /// </summary>
        public void RefreshData()
        {
            foreach (DataGridViewRow row in mDataGridView.Rows)
            {
                // Becomes false for the two name-conflict states or an empty model number. A
                // ticked row with false here is unticked below.
                bool hasCompliantModel = true;

                ISclIed iec61850Ied = row.Tag as ISclIed;

                if (iec61850Ied != null)
                {
                    // Set row style
                    switch (iec61850Ied.State)
                    {
                        // Do not exist in the device tree at all
                        case SclIedState.NotExists:
                            {
                                row.DefaultCellStyle.ForeColor = Color.Black;
                                break;
                            }

                        // Has other (something different than Details View) view(s) opened
                        case SclIedState.WasReadFromSystem:
                        case SclIedState.MatchesInSystem:
                            {
                                row.DefaultCellStyle.ForeColor = Color.Blue;
                                break;
                            }

                        // Details View opened
                        case SclIedState.IsDetailsViewOpened:
                            {
                                row.DefaultCellStyle.ForeColor = Color.Gray;
                                break;
                            }

                        // Cannot import - device cannot be read, read failed, should not be opened
                        // Model number should be defined (forced to match .icd file)
                        case SclIedState.IedWithTheSameNameAlreadyExistsInTheSystem:
                        case SclIedState.IedWithTheSameNameButDifferentModelNumberAlreadyExistsInTheSystem:
                            {
                                row.DefaultCellStyle.ForeColor = Color.Red;
                                hasCompliantModel = false;
                                break;
                            }

                        default:
                            {
                                row.DefaultCellStyle.ForeColor = Color.Gray;
                                break;
                            }
                    }

                    // Set model number default text cell style
                    DataGridViewCell dataGridViewModelNumberCell = row.Cells[IedModelNumberColumnIndex];
                    // An empty model number gets italics, since AddItem put the placeholder text
                    // into that cell. It also counts as non-compliant.
                    if (string.IsNullOrEmpty(iec61850Ied.ModelNumber))
                    {
                        dataGridViewModelNumberCell.Style.Font = new Font(mDataGridView.DefaultCellStyle.Font, FontStyle.Italic);
                        hasCompliantModel = false;
                    }
                    else
                    {
                        dataGridViewModelNumberCell.Style.Font = new Font(mDataGridView.DefaultCellStyle.Font, FontStyle.Regular);
                    }

                    // The cast to bool relies on AddItem having set every checkbox to false rather
                    // than leaving it null.
                    DataGridViewCheckBoxCell dataGridViewCheckBoxCell = row.Cells[IedImportColumnIndex] as DataGridViewCheckBoxCell;

                    // perform all checks necessary
                    if ((bool)dataGridViewCheckBoxCell.Value && !hasCompliantModel)
                    {
                        // Writing false raises CellValueChanged, which lowers
                        // mNumberOfAllCheckedItems and may disable Import. EndEdit commits the
                        // change.
                        dataGridViewCheckBoxCell.Value = false;
                        mDataGridView.EndEdit();
                    }
                }
            }
        }

        /// <summary>
        /// Also called from ChangeLanguage with the presenter's selected element. It re-runs itself
        /// on the UI thread when needed.
        /// </summary>
        public void PrepareForImport(IElementProxy proxy)
        {
            if (InvokeRequired)
            {
                Invoke(new Action<IElementProxy>(PrepareForImport), new object[] { proxy });
                return;
            }

            if (proxy != null)
            {
                IElement e = proxy.Data;
                // Import is allowed only when the selected element is a DataStorage,
                // DataSubStation, DataVoltageLevel or DataBay.
                mImportAllowed = e != null && (e is DataStorage || e is DataSubStation || e is DataVoltageLevel || e is DataBay); // in document view, specify true to import everywhere
                if (mImportAllowed)
                {
                    // Produces text of the form "<ImportTo> [name]". For an element named Bay1 the
                    // brackets hold Bay1. The tooltip adds the description in parentheses when one
                    // exists.
                    mToolStripButtonImport.Text = string.Format("{0} [{1}]", LanguageResources.GetString("ImportTo"), e.Name);
                    if (!string.IsNullOrEmpty(e.Description))
                    {
                        mToolStripButtonImport.ToolTipText = string.Format("{0} {1} ({2})", LanguageResources.GetString("ImportTo"), e.Name, e.Description);
                    }
                    else
                    {
                        mToolStripButtonImport.ToolTipText = string.Format("{0} {1}", LanguageResources.GetString("ImportTo"), e.Name);
                    }
                }
                else
                {
                    mToolStripButtonImport.Text = LanguageResources.GetString("Import");
                    mToolStripButtonImport.ToolTipText = string.Empty;
                }

                bool numberOfAllCheckedItemsGreaterThanZero = mNumberOfAllCheckedItems > 0;

                // Both conditions must hold. A suitable tree target with zero ticked rows still
                // leaves Import disabled.
                mToolStripButtonImport.Enabled = mImportAllowed && numberOfAllCheckedItemsGreaterThanZero;
            }
            else
            {
                // With no selected element, import is disallowed whatever is ticked.
                mImportAllowed = false;
                mToolStripButtonImport.Enabled = mImportAllowed;
            }
        }

        private void mDataGridView_SelectionChanged(object sender, EventArgs e)
        {
            // Re-applies the same enable rule as CellValueChanged and PrepareForImport.
            bool numberOfAllCheckedItemsGreaterThanZero = mNumberOfAllCheckedItems > 0;

            this.mToolStripButtonImport.Enabled = mImportAllowed && numberOfAllCheckedItemsGreaterThanZero;
        }

        /// <summary>
        /// Lets the user set a model number by double-clicking a row. The header row, index -1, is
        /// ignored, and so are IEDs whose model number is fixed.
        /// </summary>
        private void mDataGridView_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex != -1)
            {
                DataGridViewRow dataGridViewRow = mDataGridView.Rows[e.RowIndex];
                ISclIed iec61850Ied = dataGridViewRow.Tag as ISclIed;

                if (iec61850Ied != null && iec61850Ied.IsModelNumberFixed == false)
                {
                    // With a list of supported models, the choice is limited to that list through
                    // the default-settings wizard. With an empty list, a free-text dialog is used
                    // instead.
                    if (iec61850Ied.SupportedModelNumbers.Count > 0)
                    {
                        // Copied into a list only to produce the array the wizard presenter
                        // expects.
                        List<string> supportedModels = new List<string>();

                        foreach (string model in iec61850Ied.SupportedModelNumbers)
                        {
                            supportedModels.Add(model);
                        }

                        OpenDefaultSettingsWizard frmOpenSettings;
                        // Pre-selects the current model number in the wizard when one is already
                        // set.
                        if (!string.IsNullOrEmpty(iec61850Ied.ModelNumber))
                        {
                            frmOpenSettings = new OpenDefaultSettingsWizard(null, WizardModeEnum.ConfigureSettingsOnly,
                                                                        string.Empty, iec61850Ied.ModelNumber);
                        }
                        else
                        {
                            frmOpenSettings = new OpenDefaultSettingsWizard(null, WizardModeEnum.ConfigureSettingsOnly);
                        }

                        frmOpenSettings.Presenter.Models = supportedModels.ToArray();

                        if (frmOpenSettings.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK)
                        {
                            // The cell text depends on DeviceModelNumber. A regex match shows it
                            // as is, a non-match formats DeviceType and DeviceModelNumber with the
                            // configured format, and an empty value shows ModelNumber.
                            iec61850Ied.ModelNumber = frmOpenSettings.DeviceModel;
                            if (!string.IsNullOrEmpty(iec61850Ied.DeviceModelNumber))
                            {
                                Regex regex = new Regex(Px40_MODEL_NUMBER);
                                if (regex.Match(iec61850Ied.DeviceModelNumber).Success)
                                {
                                    dataGridViewRow.Cells[IedModelNumberColumnIndex].Value = iec61850Ied.DeviceModelNumber;
                                    // Writing the cell raises CellValueChanged. When the current
                                    // cell is a text cell, that handler copies the cell text into
                                    // ModelNumber and starts CheckSelected. ModelNumber is
                                    // therefore set back to the wizard's DeviceModel after each
                                    // cell write.
                                    iec61850Ied.ModelNumber = frmOpenSettings.DeviceModel;
                                }
                                else
                                {
                                    dataGridViewRow.Cells[IedModelNumberColumnIndex].Value
                                        = string.Format(Studio.Settings.Properties.Settings.Default.IEC103PresentedTypeAndModelNameFormat, iec61850Ied.DeviceType, iec61850Ied.DeviceModelNumber);
                                    iec61850Ied.ModelNumber = frmOpenSettings.DeviceModel;
                                }
                            }
                            else
                            {
                                dataGridViewRow.Cells[IedModelNumberColumnIndex].Value
                                    = iec61850Ied.ModelNumber;
                            }

                        }
                    }
                    else
                    {
                        // Free-text fallback. It shows the current model number and asks for the
                        // full new one.
                        DialogString itemName = new DialogString(LanguageResources.GetString("IEDModel"), iec61850Ied.ModelNumber);
                        itemName.HintLabelKey = string.Format(LanguageResources.CultureInformation, LanguageResources.GetString("PleaseTypeTheFullModelNumberThenClick"), LanguageResources.GetString("OK"));
                        itemName.CurrentValueLabelKey = "CurrentModelNumber";
                        itemName.NewValueLabelKey = "NewModelNumber";
                        if (itemName.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK)
                        {
                            // The cell write that follows raises CellValueChanged, which can copy
                            // the same text back into ModelNumber and start CheckSelected.
                            iec61850Ied.ModelNumber = itemName.NewString;
                            dataGridViewRow.Cells[IedModelNumberColumnIndex].Value = iec61850Ied.ModelNumber;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Validates a checkbox change before it takes effect. A checkbox cell becomes dirty as
        /// soon as it is clicked, so the change is either committed (firing CellValueChanged) or
        /// cancelled here. The checks run on every dirty checkbox change, unticking included. The
        /// first failing check shows its balloon, and checkPassed stops the later ones.
        /// </summary>
        private void mDataGridView_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            AIec61850SclFile mSclFileWrapper = null;
            bool isSclFileLoaded = false;
            try
            {
                if (mDataGridView.IsCurrentCellDirty)
                {
                    Cursor.Current = Cursors.WaitCursor;

                    // Mouse position in form coordinates, captured before the checks so each
                    // warning balloon appears near the click.
                    Point point = PointToClient(Cursor.Position);

                    if ((this.mDataGridView.CurrentCell is DataGridViewCheckBoxCell))
                    {
                        DataGridViewRow dataGridViewRow = mDataGridView.CurrentRow;

                        // perform all checks necessary
                        bool checkPassed = true;

                        ISclIed iec61850Ied = dataGridViewRow.Tag as ISclIed;
                        // When the presenter reports that the device does not exist, the state
                        // becomes IsDetailsViewOpened, which RefreshData paints gray.
                        if (!mPresenter.CheckIfDeviceExist(iec61850Ied))
                        {
                            iec61850Ied.State = SclIedState.IsDetailsViewOpened;
                        }

                        // new wrapper
                        mSclFileWrapper = new AIec61850SclFile();
                        mSclFileWrapper.FilePath = Path.GetDirectoryName(mSclFilePath);
                        mSclFileWrapper.FileName = Path.GetFileName(mSclFilePath);
                        mSclFileWrapper.LoadSclFile();
                        isSclFileLoaded = true;

                        // perform check only for SCD information in EdII, NOTE: ICD, CID and IID gets template data from System
                        if (checkPassed && mSclFileWrapper.GetSclIecEdition() == AIec61850SclFile.IecEdition.EdII && Path.GetExtension(mSclFilePath).ToLower().Equals(".scd")
                            && string.IsNullOrEmpty(mSclFileWrapper.FindTemplateEd2ByUniqueID(iec61850Ied)))
                        {
                            checkPassed = false;

                            ShowToolTipIedAlreadyExists(LanguageResources.GetString("NoMatchingICDTemplateCanBeFound"), point);
                        }

                        if (checkPassed && iec61850Ied.State == SclIedState.IedWithTheSameNameAlreadyExistsInTheSystem)
                        {
                            checkPassed = false;

                            ShowToolTipIedAlreadyExists(LanguageResources.GetString("AIEDWithTheSameNameAlreadyExistsInTheSystem"), point);
                        }

                        if (checkPassed && iec61850Ied.State == SclIedState.IedWithTheSameNameButDifferentModelNumberAlreadyExistsInTheSystem)
                        {
                            checkPassed = false;

                            ShowToolTipIedAlreadyExists(LanguageResources.GetString("AIEDWithTheSameNameButDifferentModelNumberAlreadyExistsInTheSystem"), point);
                        }

                        if (checkPassed && string.IsNullOrEmpty(iec61850Ied.ModelNumber))
                        {
                            checkPassed = false;

                            // This balloon sits at the bottom-right corner of the selected row's
                            // model-number cell, shifted down by the header height. With
                            // FullRowSelect and MultiSelect off, SelectedRows[0] is that row.
                            Point location = ((DataGridView)sender).GetCellDisplayRectangle(IedModelNumberColumnIndex, ((DataGridView)sender).SelectedRows[0].Index, false).Location;
                            Size size = ((DataGridView)sender).GetCellDisplayRectangle(IedModelNumberColumnIndex, ((DataGridView)sender).SelectedRows[0].Index, false).Size;
                            location += size;
                            location.Y = location.Y + ((DataGridView)sender).Columns[IedImportColumnIndex].HeaderCell.Size.Height;
                            ShowToolTipIedWithoutModel(string.Format("{0}.", LanguageResources.GetString("PleaseDefineAModelNumber")), location);
                        }

                        if (checkPassed)
                        {
                            // Committing makes the grid raise CellValueChanged, which updates the
                            // ticked count and the Import button. CancelEdit restores the previous
                            // tick.
                            mDataGridView.CommitEdit(DataGridViewDataErrorContexts.Commit);
                        }
                        else
                        {
                            mDataGridView.CancelEdit();
                        }
                    }
                }
            }
            finally
            {
                // Runs even if loading or a check throws, so the cursor is always restored and a
                // loaded wrapper is released.
                Cursor.Current = Cursors.Default;
                //close iec61850 wrapper
                isSclFileLoaded = DisposeSclWrapper(mSclFileWrapper, isSclFileLoaded);
            }
        }

        /// <summary>
        /// Disposes the wrapper only when isFileLoaded is true, and logs any exception instead of
        /// passing it on. The flag is cleared before Dispose, so the result is false after an
        /// attempt even if Dispose threw. When nothing was loaded, the false input comes back
        /// unchanged.
        /// </summary>
        private static bool DisposeSclWrapper(AIec61850SclFile mSclFileWrapper, bool isFileLoaded)
        {
            try
            {
                if (isFileLoaded)
                {
                    isFileLoaded = false;
                    mSclFileWrapper.Dispose();
                }
            }
            catch (Exception e)
            {
                EventLogger.Instance.WriteException(e);
            }
            return isFileLoaded;
        }

        private void mDataGridView_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Only two columns react: Import maintains the ticked count, and ModelNumber copies
            // its text into the IED.
            switch (e.ColumnIndex)
            {
                case IedImportColumnIndex:
                    {
                        // Negative indices come from header cells and are skipped.
                        if (e.RowIndex >= 0 && e.ColumnIndex >= 0)
                        {
                            DataGridViewCheckBoxCell dataGridViewCheckBoxCell = mDataGridView.Rows[e.RowIndex].Cells[e.ColumnIndex] as DataGridViewCheckBoxCell;
                            if (dataGridViewCheckBoxCell != null)
                            {
                                // A tick adds one. An untick subtracts one but never takes the
                                // counter below zero. For example, ticking three rows and
                                // unticking one leaves 2, so Import stays enabled when allowed.
                                if ((bool)dataGridViewCheckBoxCell.Value == true)
                                {
                                    mNumberOfAllCheckedItems++;
                                }
                                else
                                {
                                    if (mNumberOfAllCheckedItems > 0)
                                    {
                                        mNumberOfAllCheckedItems--;
                                    }
                                }

                                bool numberOfAllCheckedItemsGreaterThanZero = mNumberOfAllCheckedItems > 0;

                                mToolStripButtonImport.Enabled = mImportAllowed && numberOfAllCheckedItemsGreaterThanZero;
                            }
                        }

                        break;
                    }

                // The model-number column is read-only in the designer, so this case runs on
                // writes from code such as the double-click handler.
                case IedModelNumberColumnIndex:
                    {
                        if (mDataGridView.CurrentCell is DataGridViewTextBoxCell)
                        {
                            DataGridViewRow dataGridViewRow = mDataGridView.CurrentRow;
                            ISclIed iec61850Ied = dataGridViewRow.Tag as ISclIed;
                            if (iec61850Ied != null)
                            {
                                // The new model number is followed by a CheckSelected run.
                                // SelectedItems returns just the current row's IED.
                                iec61850Ied.ModelNumber = dataGridViewRow.Cells[e.ColumnIndex].Value.ToString();
                                mPresenter.Start(Operation.CheckSelected);
                            }
                        }

                        break;
                    }

                default:
                    {
                        break;
                    }
            }
        }

        #region Toolbar

        /// <summary>
        /// Check all items
        /// </summary>
        private void mToolStrinpButtonCheckAll_Click(object sender, EventArgs e)
        {
            // Check all applies the same checks as the dirty-state handler, without balloons and
            // without CheckIfDeviceExist. It also unticks rows that fail, so it can clear existing
            // ticks. One wrapper serves every row and is disposed in the finally block.
            AIec61850SclFile mSclFileWrapper = null;
            bool isSclFileLoaded = false;
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                // new wrapper
                mSclFileWrapper = new AIec61850SclFile();
                mSclFileWrapper.FilePath = Path.GetDirectoryName(mSclFilePath);
                mSclFileWrapper.FileName = Path.GetFileName(mSclFilePath);
                mSclFileWrapper.LoadSclFile();
                isSclFileLoaded = true;

                foreach (DataGridViewRow dataGridViewRow in mDataGridView.Rows)
                {
                    // perform all checks necessary
                    bool checkPassed = true;

                    ISclIed iec61850Ied = dataGridViewRow.Tag as ISclIed;

                    // perform check only for SCD information in EdII, NOTE: ICD, CID and IID gets template data from System
                    if (mSclFileWrapper.GetSclIecEdition() == AIec61850SclFile.IecEdition.EdII && Path.GetExtension(mSclFilePath).ToLower().Equals(".scd")
                     && string.IsNullOrEmpty(mSclFileWrapper.FindTemplateEd2ByUniqueID(iec61850Ied)))
                    {
                        checkPassed = false;
                    }

                    if (iec61850Ied.State == SclIedState.IedWithTheSameNameAlreadyExistsInTheSystem)
                    {
                        checkPassed = false;
                    }

                    if (iec61850Ied.State == SclIedState.IedWithTheSameNameButDifferentModelNumberAlreadyExistsInTheSystem)
                    {
                        checkPassed = false;
                    }

                    if (string.IsNullOrEmpty(iec61850Ied.ModelNumber))
                    {
                        checkPassed = false;
                    }

                    DataGridViewCheckBoxCell dataGridViewCheckBoxCell = dataGridViewRow.Cells[IedImportColumnIndex] as DataGridViewCheckBoxCell;

                    if (dataGridViewCheckBoxCell != null)
                    {
                        if (checkPassed)
                        {
                            if (!(bool)dataGridViewCheckBoxCell.Value)
                            {
                                // EndEdit after each change commits it, so CellValueChanged keeps
                                // mNumberOfAllCheckedItems in step.
                                dataGridViewCheckBoxCell.Value = true;
                                mDataGridView.EndEdit();
                            }
                        }
                        else
                        {
                            if ((bool)dataGridViewCheckBoxCell.Value)
                            {
                                dataGridViewCheckBoxCell.Value = false;
                                mDataGridView.EndEdit();
                            }
                        }
                    }
                }
            }
            finally
            {
                Cursor.Current = Cursors.Default;
                isSclFileLoaded = DisposeSclWrapper(mSclFileWrapper, isSclFileLoaded);
            }
        }

        /// <summary>
        /// Uncheck all items
        /// </summary>
        private void mToolStripButtonUncheckAll_Click(object sender, EventArgs e)
        {
            // Unticks only rows that are ticked. Each change raises CellValueChanged, bringing the
            // count down to zero and disabling Import.
            foreach (DataGridViewRow dataGridViewRow in mDataGridView.Rows)
            {
                DataGridViewCheckBoxCell dataGridViewCheckBoxCell = dataGridViewRow.Cells[IedImportColumnIndex] as DataGridViewCheckBoxCell;

                if (dataGridViewCheckBoxCell != null)
                {
                    if ((bool)dataGridViewCheckBoxCell.Value)
                    {
                        dataGridViewCheckBoxCell.Value = false;
                        mDataGridView.EndEdit();
                    }
                }
            }
        }

        /// <summary>
        /// Refresh all ISclIed's states
        /// </summary>
        private void mToolStripButtonRefresh_Click(object sender, EventArgs e)
        {
            // Shows the panel, then scales it to the number of rows so steps reported during
            // CheckAll fill the bar.
            this.progressPanel.Label = LanguageResources.GetString("Refreshing") + "...";
            ShowProgress();
            this.progressPanel.Value = 0;
            this.progressPanel.Maximum = mDataGridView.Rows.Count;
            mPresenter.Start(Operation.CheckAll);
        }

        /// <summary>
        /// Import all selected IEDs to Studio system tree on the given position
        /// </summary>
        private void mToolStripButtonImport_Click(object sender, EventArgs e)
        {
            // Unlike Refresh, this does not show the progress panel. The toolbar is disabled
            // around Start and enabled again as soon as Start returns.
            this.progressPanel.Label = LanguageResources.GetString("Importing") + "...";
            this.progressPanel.Value = 0;
            this.progressPanel.Maximum = mDataGridView.Rows.Count;
            DisableToolbar();
            mPresenter.Start(Operation.Import);
            EnableToolbar();
        }

        /// <summary>
        /// View SCL file content in SCL viewer form
        /// </summary>
        private void mToolStripButtonViewSCL_Click(object sender, EventArgs e)
        {
            // Shows the presenter's file in a viewer dialog only if LoadFile succeeds. The using
            // block disposes the dialog either way.
            using (DialogSclFileView frmViewSCLFile = new DialogSclFileView(mPresenter.FilePath))
            {
                if (frmViewSCLFile.LoadFile())
                {
                    frmViewSCLFile.ShowDialog(this);
                }
            }
        }

        #endregion

        #region DataGridView

        /// <summary>
        /// Select the item on which the user right clicked
        /// </summary>
        private void mDataGridViewContextMenuStrip_Opening(object sender, CancelEventArgs e)
        {
            // Converts the mouse position to grid coordinates and hit-tests it.
            Point pointRelativeToDataGridView = mDataGridView.PointToClient(Control.MousePosition);
            DataGridView.HitTestInfo hitTestInfo = mDataGridView.HitTest(pointRelativeToDataGridView.X, pointRelativeToDataGridView.Y);

            if (hitTestInfo.Type == DataGridViewHitTestType.Cell)
            {
                // A right-click on a cell makes that row current and selected, so Show full
                // details and SelectedItems act on it.
                mDataGridView.ClearSelection();
                mDataGridView.CurrentCell = mDataGridView.Rows[hitTestInfo.RowIndex].Cells[hitTestInfo.ColumnIndex];
                mDataGridView.Rows[hitTestInfo.RowIndex].Selected = true;
            }
            else
            {

                // Anywhere other than a cell, the menu does not open.
                e.Cancel = true;
            }
            return;
        }

        /// <summary>
        /// View the ISclIed details
        /// </summary>
        private void showFullDetailsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Returns quietly when there is no row, no current row, or no IED on the row.
            if (mDataGridView.Rows.Count == 0)
            {
                return;
            }

            DataGridViewRow dataGridViewRow = mDataGridView.CurrentRow;
            if (dataGridViewRow == null)
            {
                return;
            }

            ISclIed iec61850Ied = dataGridViewRow.Tag as ISclIed;
            if (iec61850Ied == null)
            {
                return;
            }

            // The details dialog is modal and disposed as soon as it closes.
            using (IedDetails iedDetails = new IedDetails(iec61850Ied))
            {
                iedDetails.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm());
            }
        }

        #endregion

        #region IDocumentImportExplorerView Members

        public void PerformStep()
        {
            // The bar's range comes from Refresh or Import, which set Maximum to the row count.
            this.progressPanel.PerformStep();
        }

        /// <summary>
        /// Lets the presenter change the panel text while an operation runs.
        /// </summary>
        public string ProgressLabel
        {
            get
            {
                return this.progressPanel.Label;
            }
            set
            {
                this.progressPanel.Label = value;
            }
        }

        /// <summary>
        /// Called by the presenter for each IED, possibly off the UI thread, in which case it
        /// re-runs through Invoke. It builds a row whose cells follow the column order above. The
        /// checkbox starts false so the bool casts elsewhere never meet null. The Tag holds the
        /// IED, which every handler reads back. An empty model number shows the
        /// "DoubleClickToDefine" placeholder instead.
        /// </summary>
        [CLSCompliant(false)]
        public void AddItem(ISclIed ied)
        {
            if (mDataGridView.InvokeRequired)
            {
                this.Invoke(new Action<ISclIed>(this.AddItem), new object[] { ied });
                return;
            }

            // set row cells
            DataGridViewCheckBoxCell dataGridViewCheckBoxCell = new DataGridViewCheckBoxCell();
            DataGridViewTextBoxCell dataGridViewTextBoxCellName = new DataGridViewTextBoxCell();
            DataGridViewTextBoxCell dataGridViewTextBoxCellType = new DataGridViewTextBoxCell();
            DataGridViewTextBoxCell dataGridViewTextBoxCellManufacturer = new DataGridViewTextBoxCell();
            DataGridViewTextBoxCell dataGridViewTextBoxCellModelNumber = new DataGridViewTextBoxCell();
            DataGridViewTextBoxCell dataGridViewTextBoxCellConfigVersion = new DataGridViewTextBoxCell();

            dataGridViewCheckBoxCell.Value = false;
            dataGridViewTextBoxCellName.Value = ied.Name;
            dataGridViewTextBoxCellType.Value = ied.Type;
            dataGridViewTextBoxCellManufacturer.Value = ied.Manufacturer;
            dataGridViewTextBoxCellConfigVersion.Value = ied.ConfigVersion;

            if (!string.IsNullOrEmpty(ied.ModelNumber))
            {
                dataGridViewTextBoxCellModelNumber.Value = ied.ModelNumber;
            }
            else
            {
                dataGridViewTextBoxCellModelNumber.Value = LanguageResources.GetString("DoubleClickToDefine");
            }

            DataGridViewRow dataGridViewRow = new DataGridViewRow();
            dataGridViewRow.Tag = ied;
            dataGridViewRow.Cells.Add(dataGridViewCheckBoxCell);
            dataGridViewRow.Cells.Add(dataGridViewTextBoxCellName);
            dataGridViewRow.Cells.Add(dataGridViewTextBoxCellType);
            dataGridViewRow.Cells.Add(dataGridViewTextBoxCellManufacturer);
            dataGridViewRow.Cells.Add(dataGridViewTextBoxCellModelNumber);
            dataGridViewRow.Cells.Add(dataGridViewTextBoxCellConfigVersion);

            mDataGridView.Rows.Add(dataGridViewRow);
        }

        /// <summary>
        /// Get the items selected in the data grid view
        /// </summary>
        /// <returns></returns>
        [CLSCompliant(false)]
        public ReadOnlyCollection<ISclIed> SelectedItems
        {
            get
            {
                return this.PrepareSelectedItems().AsReadOnly();
            }
        }

        /// <summary>
        /// Returns at most one IED, the one on the current row, regardless of the checkboxes. With
        /// no current row the list is empty.
        /// </summary>
        private List<ISclIed> PrepareSelectedItems()
        {
            if (mDataGridView.InvokeRequired)
            {
                return (List<ISclIed>)mDataGridView.Invoke(new GetCheckedItemsCallback(this.PrepareSelectedItems));
            }
            else
            {
                List<ISclIed> ieds = new List<ISclIed>();

                DataGridViewRow dataGridViewRow = mDataGridView.CurrentRow;

                if (dataGridViewRow != null)
                {
                    ISclIed ied = dataGridViewRow.Tag as ISclIed;

                    ieds.Add(ied);
                }

                return ieds;
            }
        }
        /// <summary>
        /// Get the items checked in the data grid view
        /// </summary>
        /// <returns></returns>
        [CLSCompliant(false)]
        public ReadOnlyCollection<ISclIed> CheckedItems
        {
            get
            {
                return this.PrepareCheckedItems().AsReadOnly();
            }
        }

        /// <summary>
        /// Collects the IED of every ticked row, in grid order. This is the set the presenter's
        /// import works from.
        /// </summary>
        private List<ISclIed> PrepareCheckedItems() {
            if (mDataGridView.InvokeRequired) {
                return (List<ISclIed>)mDataGridView.Invoke(new GetCheckedItemsCallback(this.PrepareCheckedItems));
            } else {
                List<ISclIed> ieds = new List<ISclIed>();

                foreach (DataGridViewRow dataGridViewRow in mDataGridView.Rows) {
                    DataGridViewCheckBoxCell dataGridViewCheckBoxCell = dataGridViewRow.Cells[IedImportColumnIndex] as DataGridViewCheckBoxCell;

                    if (dataGridViewCheckBoxCell != null) {
                        bool check = (bool)dataGridViewCheckBoxCell.Value;
                        if (check) {
                            ISclIed ied = dataGridViewRow.Tag as ISclIed;

                            ieds.Add(ied);
                        }
                    }
                }

                return ieds;
            }
        }

        /// <summary>
        /// Asks the presenter to close, removes this file's entry from the open files, and deletes
        /// a temporary file's directory recursively. base.OnClosed runs in finally, so it happens
        /// even if the deletion throws.
        /// </summary>
        protected override void OnClosed(EventArgs e)
        {
            try
            {
                mPresenter.Start(Operation.Close);

                // The dummy proxy only identifies the entry to remove. It carries the source path
                // when there is one, otherwise the file that was read.
                IFileProxy fileProxy = new DummyFileProxy(string.IsNullOrEmpty(mSourceSclFilePath) ? mSclFilePath : mSourceSclFilePath);
                mPresenter.FilesManager.OpenFiles.Delete(fileProxy);

                if (mIsTemporary)
                {
                    Directory.Delete(Path.GetDirectoryName(mSclFilePath), true);
                }
            }
            finally
            {
                base.OnClosed(e);
            }
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            // Skipped in the designer, where the language resources are not loaded.
            if (!DesignMode)
            {
                this.ChangeLanguage(LanguageResources.Manager);
            }
        }
        #region IDocumentView Members

        /// <summary>
        /// Explicit interface implementation that forwards to Form.Close, which ends in OnClosed.
        /// </summary>
        void IDocumentView.Close()
        {
            this.Close();
        }

        public bool DataSelected
        {
            // Always false for this document.
            get { return false; }
        }

        #endregion

        #region IPrintable Members

        /// <summary>
        /// Printing is not supported: no print document, no custom dialog, and the three dialog
        /// methods do nothing.
        /// </summary>
        public System.Drawing.Printing.PrintDocument PrintDocument
        {
            get
            {
                return null;
            }
        }

        public bool CustomPrintEnable
        {
            get { return false; }
        }

        public void ShowCustomPrintDialog()
        {
        }

        public void ShowCustomPrintPreviewDialog()
        {
        }

        public void ShowCustomPageSetupDialog()
        {
        }

        #endregion

        /// <summary>
        /// Re-applies every localised text at runtime. Column Name values are localised too, which
        /// is harmless because the handlers address columns by index.
        /// </summary>
        public void ChangeLanguage(IResourceManager rm)
        {
            this.ToolTipText = rm.GetString("ExplorerSCLFile");
            this.progressPanel.Label = rm.GetString("Loading");
            this.toolStripCommands.Text = rm.GetString("SettingsCommands");
            this.mToolStripButtonCheckAll.Text = rm.GetString("CheckAll");
            this.mToolStripButtonCheckAll.ToolTipText = rm.GetString("CheckAll");
            this.mToolStripButtonUncheckAll.Text = rm.GetString("UncheckAll");
            this.mToolStripButtonUncheckAll.ToolTipText = rm.GetString("UncheckAll");
            this.mToolStripButtonRefresh.Text = LanguageResources.GetString("Refresh");
            this.mToolStripButtonRefresh.ToolTipText = LanguageResources.GetString("RefreshDeviceList");
            this.mToolStripButtonViewSCL.Text = rm.GetString("ViewSCL");
            this.mToolStripButtonViewSCL.ToolTipText = rm.GetString("ViewSCLFileContent");
            this.mToolStripButtonImport.Text = rm.GetString("Import");
            this.mToolStripButtonImport.ToolTipText = rm.GetString("ImportSelectedDevices");
            this.showFullDetailsToolStripMenuItem.Text = LanguageResources.GetString("ShowFullDetails");
            this.mDataGridViewColumnImport.HeaderText = LanguageResources.GetString("Import");
            this.mDataGridViewColumnName.HeaderText = LanguageResources.GetString("Name");
            this.mDataGridViewColumnType.HeaderText = LanguageResources.GetString("Type");
            this.mDataGridViewColumnManufacturer.HeaderText = LanguageResources.GetString("Manufacturer");
            this.mDataGridViewColumnModelNumber.HeaderText = LanguageResources.GetString("ModelNumber");
            this.mDataGridViewColumnConfigVersion.HeaderText = LanguageResources.GetString("ConfigVersion");
            this.mDataGridView.Columns[IedImportColumnIndex].Name = rm.GetString("Import");
            this.mDataGridView.Columns[IedNameColumnIndex].Name = rm.GetString("Name");
            this.mDataGridView.Columns[2].Name = rm.GetString("Type");
            this.mDataGridView.Columns[3].Name = rm.GetString("Manufacturer");
            this.mDataGridView.Columns[IedModelNumberColumnIndex].Name = rm.GetString("ModelNumber");
            this.mDataGridView.Columns[5].Name = rm.GetString("ConfigVersion");
            this.toolTipIedAlreadyExists.ToolTipTitle = rm.GetString("Warning");
            this.toolTipIedWithoutModel.ToolTipTitle = rm.GetString("Warning");            

            // Must come last, because when import is allowed it replaces the Import button text
            // and tooltip set just above with the "ImportTo [name]" form.
            this.PrepareForImport(mPresenter.DataFacade.SelectedElement);
        }
        #endregion

        #region IDocumentView

        /// <summary>
        /// Progress for this document goes through the progress panel, so these IDocumentView
        /// members do nothing and GetDataForPrint returns null.
        /// </summary>
        public void SetProgress(int current, int maximum)
        {
        }

        public void SetProgressMessage(string message)
        {
        }

        public void SetViewState(bool enable, string message, bool theEnd)
        {
        }

        public System.Collections.ICollection GetDataForPrint(bool all)
        {
            return null;
        }

        #endregion
    }
}
