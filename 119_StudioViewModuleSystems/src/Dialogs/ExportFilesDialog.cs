/*
 * Lets the user pick data files from a checkbox tree and export them to a chosen folder. The
 * constructor stores the services it is given, builds the tree's node controls and applies
 * localized text. On Load, a LoadSelectableSystemWorker builds the tree model in the background,
 * and its completion handler shows the model. Each checkbox change re-evaluates whether Export is
 * enabled. Clicking Export collects the checked file nodes, asks for a destination folder, runs
 * ExportFilesWorker under a progress dialog and remembers the folder for LastExportPath.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Melrovex.Globalization;
using Melrovex.TLV.Tree;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Controls.Dialog;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.TLV.Controls;
using Studio.View.Module.Systems.Properties;
using Studio.View.Module.Systems.TLV;
using Studio.View.Module.Systems.Workers;
using Studio.View.Library;

namespace Studio.View.Module.Systems.Dialogs
{
    public partial class ExportFilesDialog : Form
    {
        /// <summary>
        /// Passed unchanged to the load worker, which reads the system structure down to substation
        /// level.
        /// </summary>
        private StorageProxy mStroageProxy;
        private NodeHelperCollection mNodeHelpers;
        private Data.Facade.FilesManagement.IFilesManager mFilesManager;
        /// <summary>
        /// Stays null until a load succeeds; GetSelectedFiles returns an empty sequence while it is
        /// null.
        /// </summary>
        private SelectableTLVModel mModel;
        private LoadSelectableSystemWorker mLoadWorker;
        /// <summary>
        /// Seeds the folder browser, and is replaced after an export so the caller can reuse it.
        /// </summary>
        private string mLastExportPath;

        public string LastExportPath { get { return mLastExportPath; } }

        public ExportFilesDialog(StorageProxy storageProxy, NodeHelperCollection nodeHelpers, Data.Facade.FilesManagement.IFilesManager filesManager, string lastExportPath)
        {
            this.mStroageProxy = storageProxy;
            this.mNodeHelpers = nodeHelpers;
            this.mFilesManager = filesManager;
            this.mLastExportPath = lastExportPath;

            // Must run before the renderer and tree setup below, because those controls are
            // created here.
            InitializeComponent();

            mTitlePanel.Renderer = new BlackToolStripRenderer();

            InitializeTreeView();
            ChangeLanguage();
        }

        private void ChangeLanguage()
        {
            Text = LanguageResources.GetString("ExportMCLCIDFiles");

            // Set before mSubTitle, which appends this localized button text to its sentence.
            buttonOK.Text = LanguageResources.GetString("Export");
            buttonCancel.Text = LanguageResources.GetString("Cancel");
            mExportToOneFolderCheckBox.Text = LanguageResources.GetString("ExportFilesToSingleFolder");

            mLabelCategory.Text = LanguageResources.GetString("MCLCIDFilesSelection");
            mSubTitle.Text = LanguageResources.GetString("ExportMCLCIDInfoLabel") + " " + buttonOK.Text + ".";
        }

        private void InitializeTreeView()
        {
            mSystemTree.TreeViewMarginTop = 2;

            // Controls
            CheckBoxTLVControl checkbox = new CheckBoxTLVControl();
            // The checkbox, icon and text controls share mNameColumn, so they draw side by side in
            // one column in the order they are added.
            checkbox.ParentColumn = mNameColumn;
            checkbox.EditEnabled = true;
            checkbox.ActivityProperty = "IsActive";
            checkbox.DataPropertyName = "IsSelected";
            checkbox.ThreeState = false;
            // Each check change recounts the selection, so Export is enabled only while at least
            // one file is checked.
            checkbox.CheckStateChanged += SelectionChanged;
            mSystemTree.NodeControls.Add(checkbox);

            IconTLVControl icon = new IconTLVControl();
            icon.ParentColumn = mNameColumn;
            mSystemTree.NodeControls.Add(icon);

            TextBoxTLVControl textbox = new TextBoxTLVControl();
            textbox.ParentColumn = mNameColumn;
            textbox.EditEnabled = false;
            textbox.ColorProperty = "ForeColor";
            textbox.FontProperty = "NodeFont";
            textbox.DataPropertyName = "Text";
            textbox.NameProperty = "Name";
            textbox.LeftMargin = 3;
            textbox.EditOnDlbClick = false;
            mSystemTree.NodeControls.Add(textbox);
        }

        private void SelectionChanged(object sender, TreePathEventArgs e)
        {
            UpdateOKButtonAvailability();
        }

        private void UpdateOKButtonAvailability()
        {
            IEnumerable<DataFile> selectedFiles = GetSelectedFiles();
            buttonOK.Enabled = selectedFiles.Count() > 0;
        }

        private void ExportFilesDialog_Load(object sender, EventArgs e)
        {
            LoadData(SelectableTLVModel.SelectableTLVModelFilter.ExportMCLCIDFiles);
        }

        private void LoadData(SelectableTLVModel.SelectableTLVModelFilter filter)
        {
            mLoadingLabel.Text = LanguageResources.GetString("Loading") + "...";
            mLoadingLabel.Visible = true;
            mSystemTree.Visible = false;
            // Export stays disabled until a model exists, so no click can run against a missing
            // model.
            buttonOK.Enabled = false;

            ExportNodeSelector selector = new ExportNodeSelector();

            mLoadWorker = new LoadSelectableSystemWorker(mStroageProxy, SystemStructureLevelEnum.Substation, mNodeHelpers, selector);
            mLoadWorker.Filter = filter;
            mLoadWorker.OnWorked += new RunWorkerCompletedEventHandler(Worker_OnWorked);
            mLoadWorker.RunWorkerAsync();
        }

        private void Worker_OnWorked(object sender, RunWorkerCompletedEventArgs e)
        {
            // Detached when the worker completes, so each load worker reports to this dialog only
            // once.
            mLoadWorker.OnWorked -= new RunWorkerCompletedEventHandler(Worker_OnWorked);

            // On failure the tree stays hidden, the label shows the not-found message, and mModel
            // stays null, so Export stays disabled.
            if (mLoadWorker.Succeeded)
            {
                mModel = mLoadWorker.Model;
                mSystemTree.Model = mModel;
                mSystemTree.ExpandAll();

                mLoadingLabel.Visible = false;
                mSystemTree.Visible = true;
            }
            else
            {
                mLoadingLabel.Text = LanguageResources.GetString("CouldNotFindMatchingMCLCIDFilesInStudioSystem");
            }

            UpdateOKButtonAvailability();
        }

        private void buttonOK_Click(object sender, EventArgs e)
        {
            IEnumerable<DataFile> selectedFiles = GetSelectedFiles();
            // Guards the click even though the button is normally disabled when nothing is
            // checked.
            if (selectedFiles.Count() < 1)
            {
                return;
            }            

            string destFolderPath = GetDestFolderPath();
            // An empty path means the folder browser was cancelled, and the export is abandoned.
            if (string.IsNullOrEmpty(destFolderPath))
            {
                return;
            }
            
            // The worker and the progress dialog are both disposed when these using blocks end.
            using (ExportFilesWorker worker = new ExportFilesWorker(selectedFiles, destFolderPath, mExportToOneFolderCheckBox.Checked, mFilesManager))
            {
                using (var dialog = ProgressDialog.Create(LanguageResources.GetString("ExportMCLCIDFiles") + "...", LanguageResources.GetString("ExportMCLCIDFiles") + "...", worker))
                {
                    dialog.Start();
                }
            }

            // Recorded only when a folder was chosen and the export was started.
            mLastExportPath = destFolderPath;
        }

        private IEnumerable<DataFile> GetSelectedFiles()
        {
            if (mModel == null)
            {
                return Enumerable.Empty<DataFile>();
            }

            // The query is lazy and is re-evaluated on each enumeration. Only FileTLVElement nodes
            // that are fully Checked and carry a DataFile payload count. For example, a checked
            // folder node or a file node with null Data is skipped.
            return mModel.FlatList
                .Where(x => x is General.TLV.Elements.File.FileTLVElement && x.IsSelected == CheckState.Checked && x.Data != null && x.Data.Data != null && x.Data.Data is DataFile)
                .Select(x => x.Data.Data as DataFile);
        }

        private string GetDestFolderPath()
        {
            string destFolderPath = string.Empty;

            using (FolderBrowserDialog dialog = new FolderBrowserDialog())
            {
                dialog.ShowNewFolderButton = true;
                // Starts browsing at the previous export folder, which comes from the constructor
                // argument the first time.
                dialog.SelectedPath = mLastExportPath;
                if (dialog.ShowDialog() == DialogResult.OK)
                {
                    destFolderPath = dialog.SelectedPath;
                }
            }

            return destFolderPath;
        }
    }
}
