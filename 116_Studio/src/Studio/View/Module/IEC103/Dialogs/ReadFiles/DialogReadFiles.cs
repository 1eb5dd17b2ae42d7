/*
 * Lets the user browse folders on a connected device, list their files, and then delete them, read
 * them out into the local file folders, or create a daily log. The constructor finds the target
 * local folders, and OnLoad builds a fixed directory tree and adds station nodes under the
 * disturbance-records node. Selecting a tree node or pressing Refresh rebuilds the file grid from
 * the selected node's path and the filter controls. The grid's selection decides whether Delete
 * and Readout are enabled. Each device operation runs in a worker shown by a ProgressDialog, and
 * its Succeeded flag is checked only after Start returns.
 */
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Controls.Dialog;
using Studio.View.Module.IEC103.Properties;
using Studio.View.Module.IEC103.Workers.S30;
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

namespace Studio.View.Module.IEC103.Dialogs.ReadFiles
{
    public partial class DialogReadFiles : Form
    {
        private IConnectionProxy mProxyConnection;
        private IDataFacade mDataFacade;
        private DataFileFolder mFilesFolder;
        /// <summary>
        /// These are found among the children of the files folder by FolderTypeId, and Readout
        /// stores extracted files in them. A folder with no matching id stays null, and if several
        /// match, the last one found wins.
        /// </summary>
        private DataFileFolder mDRFolder;
        private DataFileFolder mDailyLogsFolder;
        private DataFileFolder mDataExchangeFolder;
        /// <summary>
        /// These nodes are kept as fields so that station nodes can be added under the
        /// disturbance-records node, and so that CreateProt and IsSelectedStation can compare the
        /// selected node against them.
        /// </summary>
        private TreeNode mDisturbanceRecordsNode;
        private TreeNode mDailyLogsNode;
        private TreeNode mRootNode;
        /// <summary>
        /// The keys "S30Device" and "S30Folder" added in the constructor are the ImageKey values
        /// FillDirectoriesTV assigns to tree nodes.
        /// </summary>
        private System.Windows.Forms.ImageList mTreeIconList;

        public DialogReadFiles(IConnectionProxy conn, IDataFacade facade, DataFileFolder filesFolder)
        {
            mProxyConnection = conn;
            mDataFacade = facade;
            mFilesFolder = filesFolder;
            // The folders are looked up before InitializeComponent, but they are first used only
            // in Readout, long after construction.
            foreach (var dfFolder in mFilesFolder.GetAllChildrenByType<DataFileFolder>())
            {
                if (dfFolder.FolderTypeId == 17)
                {
                    mDRFolder = dfFolder;
                }
                if (dfFolder.FolderTypeId == 18)
                {
                    mDailyLogsFolder = dfFolder;
                }
                if (dfFolder.FolderTypeId == 19)
                {
                    mDataExchangeFolder = dfFolder;
                }
            }
            InitializeComponent();
            InitializeComponentEx();

            // This must come after InitializeComponent, because that is where mDirectoriesTV is
            // created.
            mTreeIconList = new System.Windows.Forms.ImageList();
            mTreeIconList.Images.Add("S30Device", Resources.Device);
            mTreeIconList.Images.Add("S30Folder", Resources.S30Folder);
            mDirectoriesTV.ImageList = mTreeIconList;

        }

        private void InitializeComponentEx()
        {
            // Turning off auto-generation keeps the grid to the three designer columns, which bind
            // by DataPropertyName to FileName, Date and Time in the worker's file list.
            mFilesDG.AutoGenerateColumns = false;
        }

        /// <summary>
        /// Each node's Tag is a path fragment that CurrentPath joins from the root down, and its
        /// Name is what SelectedNodeName, RefreshFilesDataGrid and GetOrCreateDataFileFolder
        /// compare against. The root's empty Tag adds nothing to a path. ExpandAll runs before any
        /// station nodes exist, since RetrieveAndAddStationsFolders adds those later.
        /// </summary>
        private void FillDirectoriesTV()
        {
            mRootNode = new TreeNode();
            mRootNode.Text = LanguageResources.GetString("MiCOMS30");
            mRootNode.Name = "MiCOMS30";
            mRootNode.Tag = string.Empty;
            mRootNode.ImageKey = "S30Device";
            mRootNode.SelectedImageKey = "S30Device";

            mDisturbanceRecordsNode = new TreeNode();
            mDisturbanceRecordsNode.Name = "DisturbanceRecords";
            mDisturbanceRecordsNode.Text = LanguageResources.GetString("DisturbanceRecords");
            mDisturbanceRecordsNode.Tag = "/ils/tmp/tra";
            mDisturbanceRecordsNode.ImageKey = "S30Folder";
            mDisturbanceRecordsNode.SelectedImageKey = "S30Folder";

            mDailyLogsNode = new TreeNode();
            mDailyLogsNode.Name = "DailyLogs";
            mDailyLogsNode.Text = LanguageResources.GetString("DailyLogs");
            mDailyLogsNode.Tag = "/ils/tmp/tmp";
            mDailyLogsNode.ImageKey = "S30Folder";
            mDailyLogsNode.SelectedImageKey = "S30Folder";

            TreeNode dataExchab = new TreeNode();
            dataExchab.Name = "DataExchange";
            dataExchab.Text = LanguageResources.GetString("DataExchange");
            dataExchab.Tag = "/ils/tmp/dax";
            dataExchab.ImageKey = "S30Folder";
            dataExchab.SelectedImageKey = "S30Folder";

            mRootNode.Nodes.Add(mDisturbanceRecordsNode);
            mRootNode.Nodes.Add(mDailyLogsNode);
            mRootNode.Nodes.Add(dataExchab);
            mRootNode.ExpandAll();
            mDirectoriesTV.Nodes.Add(mRootNode);
        }

        private void CreateProt()
        {
            using (S30CreateProtWorker worker = new S30CreateProtWorker(mDataFacade, mProxyConnection, FormatExcel))
            {
                var d = ProgressDialog.Create(LanguageResources.GetString("CreatingDailyLog"), LanguageResources.GetString("PleaseWait"), worker, false);
                d.Start();

                // The grid is refreshed only when the daily-logs node is selected; a listing for
                // any other node is left as it was.
                if (worker.Succeeded && mDirectoriesTV.SelectedNode == mDailyLogsNode)
                    RefreshFilesDataGrid();
            }
        }

        private bool RetrieveAndAddStationsFolders()
        {
            using (S30GetStationsStructWorker worker = new S30GetStationsStructWorker(mDataFacade, mProxyConnection))
            {
                var d = ProgressDialog.Create(LanguageResources.GetString("RetrievingDirectoryInformation"), LanguageResources.GetString("PleaseWait"), BackgroundChoiceButtons.Cancel, worker, true, false, false, false);

                d.Start();

                if (!worker.Succeeded)
                {
                    return false;
                }

               // Station nodes go under the disturbance-records node. That makes them direct
               // children, which is what IsSelectedStation tests, and their Tags then extend
               // "/ils/tmp/tra" in CurrentPath.
               mDisturbanceRecordsNode.Nodes.AddRange(worker.StationsNodes);

                return true;
            }
        }

        private void GetFilesListForSelectedStation()
        {
            // The path, filters and fault-record choice are read from the controls at the moment
            // of the call, so changing a filter takes effect only on the next refresh.
            using (S30GetFilesListWorker worker = new S30GetFilesListWorker(mDataFacade, mProxyConnection, CurrentPath, FilterName, FilterDate, OnlyDisturbanceRecords))
            {
                var d = ProgressDialog.Create(LanguageResources.GetString("RetrievingDirectoryInformation"), LanguageResources.GetString("PleaseWait"), BackgroundChoiceButtons.Cancel, worker, true, false, false, false);

                d.Start();

                if (!worker.Succeeded)
                {
                    return;
                }

                // On failure the method returns early, and the grid keeps the null DataSource that
                // RefreshFilesDataGrid set.
                mFilesDG.DataSource = worker.FilesList;
                // Clearing the selection leaves SelectedRows empty, so through SelectionChanged a
                // freshly loaded list starts with Delete and Readout disabled.
                mFilesDG.ClearSelection();
            }
        }

        private void RefreshFilesDataGrid()
        {
            mFilesDG.DataSource = null;
            // Clearing DataSource first raises DataSourceChanged, which disables Delete and
            // Readout. The grid stays empty when no node or the root node is selected, and
            // whenever the file-list worker fails.
            if (mDirectoriesTV.SelectedNode == null || SelectedNodeName.Equals("MiCOMS30"))
            {
                return;
            }

            GetFilesListForSelectedStation();
        }


        private void Readout()
        {
            if (SelectedFiles.Count < 1) return;

            // The target local folder is chosen from the selected tree node, not from the files
            // themselves.
            DataFileFolder fileFolder = GetOrCreateDataFileFolder(SelectedNodeName, IsSelectedStation);

            using (S30ExtractFilesWorker worker = new S30ExtractFilesWorker(mDataFacade, mProxyConnection, SelectedFiles, CurrentPath, ConvertToComtrade, fileFolder))
            {
                var d = ProgressDialog.Create(LanguageResources.GetString("ExtractingFiles"), LanguageResources.GetString("PleaseWait"), worker, false);
                d.Start();
            }
        }
        /// <summary>
        /// Station nodes map to a per-station folder under the disturbance-records folder. Other
        /// nodes are matched case-insensitively by their node Name against the daily-logs and
        /// disturbance-records folder names, and any other name falls through to the data-exchange
        /// folder.
        /// </summary>
        private DataFileFolder GetOrCreateDataFileFolder(string folderName, bool isStation)
        {
            if (isStation)
               return GetOrCreateStationDataFileFolder(folderName);

            else if (mDailyLogsFolder.Name.Equals(folderName, StringComparison.InvariantCultureIgnoreCase))
               return mDailyLogsFolder;

            else if (mDRFolder.Name.Equals(folderName, StringComparison.InvariantCultureIgnoreCase))
               return mDRFolder;

            else
               return mDataExchangeFolder;
        }

        /// <summary>
        /// The name match here is an exact, case-sensitive comparison. When no child matches, a new
        /// Station folder with id -1 is built with the disturbance-records folder as its parent and
        /// inserted through the facade's MainContainer.
        /// </summary>
        private DataFileFolder GetOrCreateStationDataFileFolder(string folderName)
        {
            DataFileFolder stationFolder = null;
            bool found = false;

            foreach (DataFileFolder df in mDRFolder.GetAllChildrenByType<DataFileFolder>())
            {
                if (df.Name.Equals(folderName))
                {
                    found = true;
                    stationFolder = df;
                    break;
                }
            }

            if (!found)
            {
                var newFolder = new DataFileFolder(-1, (int)FileFolderEnum.Station, folderName, folderName, string.Empty, "*.*", mDRFolder);
                mDataFacade.MainContainer.Insert(newFolder, mDRFolder);
                stationFolder = newFolder;
            }

            return stationFolder;
        }


        private void SetDeleteButtonAvailability()
        {
            // Both button helpers run on DataSourceChanged and on SelectionChanged, so the buttons
            // follow every rebinding and every change of selection.
            mDeleteFileBtn.Enabled = mFilesDG.SelectedRows.Count > 0;
        }

        private void SetReadoutButtonAvailability()
        {
            mReadoutBtn.Enabled = mFilesDG.SelectedRows.Count > 0;
        }

        /// <summary>
        /// Set button Text on specified IResourceManager
        /// </summary>
        /// <param name="rm">LanguageManager</param>
        public void ChangeLanguage(IResourceManager rm)
        {
            this.Text = rm.GetString("ReadFiles");
            mDirectoriesLbl.Text = rm.GetString("Directories") + ":";
            mCloseBtn.Text = rm.GetString("Close");
            mReadoutBtn.Text = rm.GetString("Readout");
            mDeleteFileBtn.Text = rm.GetString("DeleteFile");
            mCreateProtBtn.Text = rm.GetString("CreateProt");
            mRefreshBtn.Text = rm.GetString("Refresh");
            mFileSelectionGB.Text = rm.GetString("FileSelection");
            mAllFilesRB.Text = rm.GetString("AllFilesPascal");
            mFaultRecordsRB.Text = rm.GetString("FaultRecords");
            mFormatForFaultRecordsGB.Text = rm.GetString("FormatForFaultRecords");
            mFileFilterGB.Text = rm.GetString("FileFilter");
            mFileNameCB.Text = rm.GetString("FileNamePascal");
            mDateCB.Text = rm.GetString("Date");
            mDailyLogGB.Text = rm.GetString("DailyLog");
            mTextFormatRB.Text = rm.GetString("TextFormat");
            mExcelFormatRB.Text = rm.GetString("ExcelFormat");

            // Columns are indexed by the designer's AddRange order: 0 is FileName, 1 is Date and 2
            // is Time.
            mFilesDG.Columns[0].HeaderText = rm.GetString("FileNamePascal");
            mFilesDG.Columns[1].HeaderText = rm.GetString("Date");
            mFilesDG.Columns[2].HeaderText = rm.GetString("Time");
        }

        private void OnLoad(object sender, EventArgs e)
        {
            // The texts are localized only at run time, so the designer keeps its literal texts.
            if (!this.DesignMode)
                ChangeLanguage(LanguageResources.Manager);

            // The tree must be built first, because RetrieveAndAddStationsFolders adds nodes to
            // mDisturbanceRecordsNode, which FillDirectoriesTV creates. If retrieving the stations
            // fails, the dialog closes during load.
            FillDirectoriesTV();
            if (!RetrieveAndAddStationsFolders())
                this.Close();
        }

        private void OnFileNameCBCheckedChanged(object sender, EventArgs e)
        {
            mFileNameTB.Enabled = mFileNameCB.Checked;
        }

        private void OnDateCBCheckedChanged(object sender, EventArgs e)
        {
            mDateTB.Enabled = mDateCB.Checked;
        }

        private void OnCreateProtBtnClick(object sender, EventArgs e)
        {
            CreateProt();
        }

        private void OnRefreshBtnClick(object sender, EventArgs e)
        {
            RefreshFilesDataGrid();
        }

        private void OnDirectoriesTVAfterSelect(object sender, TreeViewEventArgs e)
        {
            RefreshFilesDataGrid();
        }

        private void OnDirectoriesTVBeforeCollapse(object sender, TreeViewCancelEventArgs e)
        {
        }

        private void OnFilesDGDataSourceChanged(object sender, EventArgs e)
        {
            SetDeleteButtonAvailability();
            SetReadoutButtonAvailability();
        }

        private void OnFilesDGSelectionChanged(object sender, EventArgs e)
        {
            SetDeleteButtonAvailability();
            SetReadoutButtonAvailability();
        }

        private void OnDeleteFileBtnClick(object sender, EventArgs e)
        {
            using (S30DeleteFileWorker worker = new S30DeleteFileWorker(mDataFacade, mProxyConnection, SelectedFiles, CurrentPath))
            {
                var d = ProgressDialog.Create(LanguageResources.GetString("DeletingFiles"), LanguageResources.GetString("PleaseWait"), worker, false);
                d.Start();

                // After a failed delete the grid is not refreshed, so it still shows the earlier
                // list.
                if (!worker.Succeeded)
                {
                    return;
                }

                RefreshFilesDataGrid();
            }
        }

        private void OnReadoutBtnClick(object sender, EventArgs e)
        {
            Readout();
        }

        private void OnFilesDGCellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            // Only the Date column is reformatted, and only for display, so SelectedFiles still
            // reads the raw cell value. A value in "yyyy-MM-dd HH:mm:ss" form is shown as
            // day.month.year with the time dropped. If parsing fails, result keeps DateTime's
            // default value, and the cell shows that default date.
            if (e.ColumnIndex == 1)
            {
                DateTime result;
                DateTime.TryParseExact(e.Value.ToString(), "yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out result);
                    e.Value = result.Date.ToString("dd'.'MM'.'yyyy");
            }
        }

        public string SelectedNodeName
        {
            get { return mDirectoriesTV.SelectedNode.Name; }
        }

        /// <summary>
        /// Contains checks only the direct children of the disturbance-records node, so it is true
        /// just for station nodes. It is false for the disturbance-records node itself and for the
        /// other folder nodes.
        /// </summary>
        public bool IsSelectedStation
        {
            get { return mDisturbanceRecordsNode.Nodes.Contains(mDirectoriesTV.SelectedNode); }
        }

        public bool OnlyDisturbanceRecords
        {
            get { return mFaultRecordsRB.Checked; }
        }

        public bool ConvertToComtrade
        {
            get { return mComradeRB.Checked; }
        }

        public string FilterName
        {
            // An unchecked box gives an empty filter, while a checked box passes the text box
            // content as it is, even when that is empty. FilterDate follows the same rule.
            get { return mFileNameCB.Checked == false ? string.Empty : mFileNameTB.Text; }
        }

        public string FilterDate
        {
            get { return mDateCB.Checked == false ? string.Empty : mDateTB.Text; }
        }

        public bool FormatExcel
        {
            get { return mExcelFormatRB.Checked; }
        }

        /// <summary>
        /// The path is built by walking up from the selected node and putting each Tag in front of
        /// the text so far. For example, selecting the daily-logs node gives "/ils/tmp/tmp" plus
        /// the root's empty Tag, which is "/ils/tmp/tmp". A station node with Tag T gives
        /// "/ils/tmp/tra" followed by T. With no selection the result is empty.
        /// </summary>
        public string CurrentPath
        {
            get
            {
                string currentPath = string.Empty;
                TreeNode node = mDirectoriesTV.SelectedNode;

                while (node != null)
                {
                    currentPath = node.Tag?.ToString() + currentPath;
                    node = node.Parent;
                }

                return currentPath;

            }
        }


        /// <summary>
        /// Each entry holds a row's FileName, Date and Time cell values, in that order. Because the
        /// grid has MultiSelect set to false, the list holds at most one entry.
        /// </summary>
        public List<string[]> SelectedFiles
        {
            get
            {
                if (mFilesDG.SelectedRows == null)
                {
                    return null;
                }

                List<string[]> selFiles = new List<string[]>();

                foreach (DataGridViewRow tmpItem in mFilesDG.SelectedRows)
                {
                    var aFile = new[]{
                                tmpItem.Cells[0].Value.ToString(),
                                tmpItem.Cells[1].Value.ToString(),
                                tmpItem.Cells[2].Value.ToString()
                            };


                    selFiles.Add(aFile);
                }

                return selFiles;
            }
        }

    }
}
