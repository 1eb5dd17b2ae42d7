/*
 * Shows the stored data as a checkable tree and writes each checked settings file into a print
 * file. On Load, a SavePx30SettingsInPrintFilesModel is filled from the storage proxy's data and
 * bound to the tree. Every checkbox change recomputes the checked file elements and enables OK
 * only while there is at least one. OK passes those files and the user-notes flag to a worker that
 * runs under a progress dialog. The form closes only if the worker was not canceled.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using Melrovex.Globalization;
using Melrovex.TLV.Tree;
using Studio.View.Controls.Dialog;
using Studio.Data.Facade;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.TLV.Controls;
using Studio.View.Module.General.TLV.Elements.File;
using Studio.View.Module.IEC103.Workers;
using Studio.View.Module.Systems.Managers.Models;
using Studio.View.Library;

namespace Studio.View.Module.Systems.Dialogs
{
    public partial class SavePx30SettingsInPrintFilesDialog : Form
    {
        #region Private Fields
        private StorageProxy mStorageProxy;
        private NodeHelperCollection mNodeHelpers;
        private IFilesManager mFilesManager;
        /// <summary>
        /// Assigned only in UpdateModel, which runs from Load, and read by
        /// GetCheckedElementsDataFiles; it is null before Load, so the OK-state helpers assume Load
        /// has already run.
        /// </summary>
        private SavePx30SettingsInPrintFilesModel mSaveInPrintFilesModel;
        private readonly IDataFacade mDataFacade;
        #endregion

        #region Constructor
        /// <summary>
        /// Constructor
        /// </summary>
        public SavePx30SettingsInPrintFilesDialog(StorageProxy storageProxy, NodeHelperCollection nodeHelpers, IFilesManager filesManager, IDataFacade dataFacade)
        {
            mStorageProxy = storageProxy;
            mNodeHelpers = nodeHelpers;
            mFilesManager = filesManager;
            mDataFacade = dataFacade;

            // Must come before the renderer and tree setup below, because those touch controls
            // that InitializeComponent creates.
            InitializeComponent();

            mTitlePanel.Renderer = new BlackToolStripRenderer(0, 0);

            InitializeTreeView();
            ChangeLanguage();
        }
        #endregion

        #region Private Methods
        private void InitializeTreeView()
        {
            mSystemTree.TreeViewMarginTop = 2;
            mSystemTree.DefaultToolTipProvider = new TLVElementToolTipProvider();
            // Two-state checkbox bound to each element's IsSelected and gated by IsActive; every
            // check change re-runs the OK availability check.
            var checkBoxTlvControl = new CheckBoxTLVControl();
            checkBoxTlvControl.ParentColumn = mNameColumn;
            checkBoxTlvControl.EditEnabled = true;
            checkBoxTlvControl.ActivityProperty = "IsActive";
            checkBoxTlvControl.DataPropertyName = "IsSelected";
            checkBoxTlvControl.ThreeState = false;
            checkBoxTlvControl.CheckStateChanged += new EventHandler<TreePathEventArgs>(Check_CheckStateChanged);
            mSystemTree.NodeControls.Add(checkBoxTlvControl);

            var iconTlvControl = new IconTLVControl();
            iconTlvControl.ParentColumn = mNameColumn;
            mSystemTree.NodeControls.Add(iconTlvControl);

            var textBoxTlvControl = new TextBoxTLVControl();
            textBoxTlvControl.ParentColumn = mNameColumn;
            textBoxTlvControl.EditEnabled = false;
            textBoxTlvControl.ColorProperty = "ForeColor";
            textBoxTlvControl.FontProperty = "NodeFont";
            textBoxTlvControl.DataPropertyName = "Text";
            textBoxTlvControl.NameProperty = "Name";
            textBoxTlvControl.LeftMargin = 3;
            textBoxTlvControl.EditOnDlbClick = false;
            mSystemTree.NodeControls.Add(textBoxTlvControl);
        }

        private void ChangeLanguage()
        {
            Text = LanguageResources.GetString("SaveInPrintFiles");
            buttonOK.Text = LanguageResources.GetString("OK");
            buttonCancel.Text = LanguageResources.GetString("Cancel");

            mLabelCategory.Text = LanguageResources.GetString("SettingsFileSelection");
            mNameColumn.Text = LanguageResources.GetString("SettingsFiles");
            mChbIncludeUserNotes.Text = LanguageResources.GetString("IncludeUserNotes");
            // The localized sentence has no trailing period, so one is appended here.
            mSubTitle.Text = LanguageResources.GetString("SelectSettingsFilesToSaveInPrintFiles") + ".";
        }

        private void SelectFilesDialog_Load(object sender, EventArgs e)
        {
            var model = new SavePx30SettingsInPrintFilesModel(mNodeHelpers, mDataFacade);
            // The model is filled from the storage data before it is bound, so the tree shows the
            // complete set once UpdateModel sets it.
            model.Insert(mStorageProxy.Data);

            UpdateModel(model);
        }

        private void UpdateModel(SavePx30SettingsInPrintFilesModel model)
        {
            mSaveInPrintFilesModel = model;

            mSystemTree.Model = model;
            mSystemTree.ExpandAll();

            // Sets the initial OK state, which is disabled unless the model starts with a file
            // element already checked.
            UpdateOKButtonAvailability();
        }

        private void Check_CheckStateChanged(object sender, TreePathEventArgs e)
        {
            UpdateOKButtonAvailability();
        }

        private void buttonOK_Click(object sender, EventArgs e)
        {
            var dataFiles = GetCheckedElementsDataFiles();
            // OK should already be disabled when nothing is checked, but the selection is read
            // again here so the worker is never created with an empty list.
            if (dataFiles.Count() < 1)
            {
                return;
            }

            // The user-notes checkbox is read once, at click time.
            var worker = new SaveInPrintFileForManyDevicesWorker(mDataFacade, dataFiles, mChbIncludeUserNotes.Checked);

            using (var progressDialog = ProgressDialog.Create(LanguageResources.GetString("SavingPx30SettingsInPrintFiles"),
                                                               LanguageResources.GetString("SavingPx30SettingsInPrintFiles") + "...",
                                                               BackgroundChoiceButtons.Cancel,
                                                               worker, false))
            {
                // The progress dialog is disposed when the using block ends, and worker.Canceled
                // is read only after that.
                progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
            }

            // On cancel the dialog stays open, keeping the current selection so the user can try
            // again.
            if (!worker.Canceled)
            {
                Close();
            }
        }

        private void UpdateOKButtonAvailability()
        {
            var checkedElements = GetCheckedElementsDataFiles();
            buttonOK.Enabled = checkedElements.Count() > 0;
        }

        /// <summary>
        /// Only FileTLVElement nodes count, so a checked non-file node adds nothing; for example, a
        /// checked parent with two checked files gives 2. The query is lazy, so each Count() walks
        /// FlatList again, and an element whose Data.Data is not a DataFile yields null.
        /// </summary>
        private IEnumerable<DataFile> GetCheckedElementsDataFiles()
        {
            return mSaveInPrintFilesModel.FlatList
            .Where(x => x is FileTLVElement && x.IsSelected == CheckState.Checked)
            .Select(x => x.Data.Data as DataFile);
        }
        #endregion
    }
}
