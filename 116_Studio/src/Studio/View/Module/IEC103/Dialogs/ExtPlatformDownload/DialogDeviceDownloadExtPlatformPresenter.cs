/*
 * Presents a device's remote file tree in a dialog, lets the user move through folders, delete
 * remote files, and download files into the project or onto disk. ReadPath and Download each run a
 * worker under a ProgressDialog and record success in a flag. Callers check that flag immediately
 * after the call before touching the view or the results. Navigation keeps currentPath and level
 * in step with every successful listing. A download goes to a fresh temp folder, then
 * PrepareFileForCopying picks a destination for each received file, and Copy runs the copy worker.
 * InitializeAndReadRoot must run first, because it sets level and currentPath.
 */
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Facade.Workers.ExtendedPlatform;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using Studio.MsgBox;
using Studio.View.Controls.Dialog;
using Studio.View.Module.IEC103.Workers.ExtendedPlatform;
using System;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Studio.View.Library;

namespace Studio.View.Module.IEC103.Dialogs.ExtPlatformDownload
{
    public class DialogDeviceDownloadExtPlatformPresenter : GenericPresenter<IDialogDeviceDownloadExtPlatformView>
    {
        private IDataFacade mDataFacade;
        private IConnectionProxy mProxyConnection;
        private IDeviceProxy mDeviceProxy;
        /// <summary>
        /// Selects the worker variants: Custom uses the OpenCustom listing and the customized
        /// extract worker, and any other mode uses the default ones. Only Default mode sends
        /// matching datamodel files to the IEC103 installation path.
        /// </summary>
        private ExtPlatformDownloadMode mMode;
        private IFilesManager mFilesManager;
        private IDialogDeviceDownloadExtPlatformView mView;

        /// <summary>
        /// Both flags are set to false when ReadPath or Download starts, and set to true only when
        /// the worker succeeds. Read them straight after the call that set them.
        /// </summary>
        private bool readPathOperationSuccess;
        private bool downloadOperationSuccess;
        /// <summary>
        /// Holds the path of the last successful listing. InitializeAndReadRoot replaces it with
        /// the parent of the first entry, because the root is listed with an empty path.
        /// </summary>
        private String currentPath;
        /// <summary>
        /// Holds the entries from the last successful listing. The view gets this list through
        /// FolderChanged.
        /// </summary>
        private List<ExtPlatformDirectoryInfo> mReadResults;
        /// <summary>
        /// Counts how deep the user is below the root: GoInto adds one and GoBack subtracts one.
        /// GoBack does nothing at zero, so it can never climb above the root.
        /// </summary>
        private int level;

        public DialogDeviceDownloadExtPlatformPresenter(IDialogDeviceDownloadExtPlatformView view, IDataFacade facade, IDeviceProxy device, IConnectionProxy conn, IFilesManager fileManager,
            ExtPlatformDownloadMode mode)
            : base(view)
        {
            mView = view;
            mProxyConnection = conn;
            mDataFacade = facade;
            mMode = mode;
            mDeviceProxy = device;
            mFilesManager = fileManager;
        }

        public int Level
        {
            get
            {
                return this.level;
            }
        }

        /// <summary>
        /// This should be called only once when opening the window
        /// </summary>
        public void InitializeAndReadRoot()
        {
            // Resets the navigation state so that level zero matches the root listing.
            level = 0;
            currentPath = string.Empty;
            ReadPath(String.Empty);
            if (this.readPathOperationSuccess)
            {
                //Determine current path
                if (mReadResults != null && mReadResults.Count > 0)
                {
                    // Derives the real root path from an entry's remote path. For example, a first
                    // entry "/data/a.txt" gives "/data/". An empty listing leaves currentPath
                    // empty.
                    currentPath = GetParentPath(mReadResults[0].RemotePath);
                }
                mView.FolderChanged(mReadResults);
            }
            else
            {
                // If the root cannot be listed, the dialog closes, since there is nothing to show.
                mView.CloseWindow();
            }
        }

        public void GoInto(ExtPlatformDirectoryInfo element)
        {
            // Only folders can be entered. Selecting a file does nothing.
            if (element.IsFile)
            {
                return;
            }
            // Accepts only entries directly inside currentPath, which keeps level in step with the
            // path depth. Trailing separators are trimmed on both sides, so "/data/" and "/data"
            // compare equal.
            if (!Equals(GetParentPath(element.RemotePath).TrimEnd('/', '\\'), currentPath.TrimEnd('/', '\\')))
            {
                return;
            }
            // ReadPath changes currentPath only on success. A failed listing therefore leaves both
            // the path and level unchanged.
            ReadPath(element.RemotePath);
            if (readPathOperationSuccess)
            {
                this.level++;
                mView.FolderChanged(mReadResults);
            }
        }

        public void GoBack()
        {
            if (level > 0)
            {
                // Lists the parent of currentPath. Level drops only if that listing succeeds.
                ReadPath(GetParentPath(currentPath));
                if (readPathOperationSuccess)
                {
                    this.level--;
                    mView.FolderChanged(mReadResults);
                }
            }
        }

        public void DownloadFiles(List<ExtPlatformDirectoryInfo> elementsToDownload)
        {
            List<AbstractExtPlatformExtractWorker.RemoteLocalPath> listToDownload = new List<AbstractExtPlatformExtractWorker.RemoteLocalPath>();
            //Create SourceDirectory for downloading
            string tempFolder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            if (!Directory.Exists(tempFolder))
            {
                Directory.CreateDirectory(tempFolder);
            }
            foreach (ExtPlatformDirectoryInfo element in elementsToDownload)
            {
                // The local file keeps only the last segment of the remote path, placed in the
                // temp folder.
                string localpath = Path.Combine(tempFolder, Path.GetFileName(element.RemotePath));
                listToDownload.Add(new AbstractExtPlatformExtractWorker.RemoteLocalPath() { remotePath = element.RemotePath, localPath = localpath });
            }
            // Download returns null on failure, so the result is used only when
            // downloadOperationSuccess is true.
            List<ExtPlatformReceivedFileSpec> result = Download(listToDownload);
            if (downloadOperationSuccess)
            {
                List<CopyFile> copyList = this.PrepareFileForCopying(mDeviceProxy, result);
                if (copyList != null && copyList.Count > 0)
                {
                    this.Copy(copyList);
                }
            }
        }

        private void Copy(List<CopyFile> listToCopy)
        {
            // The copy worker is disposed once the progress dialog has been started and its
            // Succeeded value read.
            using (ExtPlatformCopyFilesWorker worker = new ExtPlatformCopyFilesWorker(mDataFacade, mDeviceProxy, listToCopy))
            {
                ProgressDialog.Create(LanguageResources.GetString("Adding"), LanguageResources.GetString("PleaseWait"), worker, false).Start();
                bool successed = worker.Succeeded;
            }
        }

        /// <summary>
        /// Chooses a target for each received file. Files with no matching project folder go to a
        /// folder the user picks. A datamodel matching the device's expected name goes to the
        /// IEC103 installation path in Default mode. Any other file goes into the matching project
        /// folder. Existing files are overwritten only after the user agrees.
        /// </summary>
        private List<CopyFile> PrepareFileForCopying(IDeviceProxy device, List<ExtPlatformReceivedFileSpec> result)
        {
            List<CopyFile> listToCopy = new List<CopyFile>();
            DataDevice data = device.Data as DataDevice;
            if (data == null)
            {
                return listToCopy;
            }
            // Null means the user has not been asked yet. An empty string means the user
            // cancelled, so later files without a folder are skipped without asking again.
            string pickOtherFolder = null;
            foreach (ExtPlatformReceivedFileSpec file in result)
            {
                string fileName = Path.GetFileName(file.LocalPath);
                DataFileFolder folder = DataFileUtilities.ObtainDestinationFolder(data, fileName);
                if (folder == null)
                {
                    if (pickOtherFolder == null)
                    {
                        pickOtherFolder = RequestForDestinationFolder();
                    }
                    if (!string.IsNullOrEmpty(pickOtherFolder))
                    {
                        string copyTo = Path.Combine(pickOtherFolder, fileName);
                        // An existing target file needs confirmation. If the user refuses, the
                        // file is left out of the copy list.
                        if (File.Exists(copyTo))
                        {
                            if (AskForPermissionToOverwrite(fileName, copyTo, data.Name))
                            {
                                listToCopy.Add(new CopyFile(file.LocalPath, copyTo, null));
                            }
                        }
                        else
                        {
                            listToCopy.Add(new CopyFile(file.LocalPath, copyTo, null));
                        }
                    }
                }
                else if (folder.FolderTypeId == 1
                         && Regex.IsMatch(fileName, data.ExpectedDatamodelName, RegexOptions.IgnoreCase)
                         && mMode == ExtPlatformDownloadMode.Default)
                {
                    // Without an installation path the file is logged and skipped, and the other
                    // files are still processed.
                    if (string.IsNullOrEmpty(base.FilesManager.IEC103InstallationPath))
                    {
                        EventLogger.Instance.WriteError("Could not find default DMOD path");
                        continue;
                    }
                    string copyTo = Path.Combine(base.FilesManager.IEC103InstallationPath, fileName);
                    if (File.Exists(copyTo))
                    {
                        if (AskForPermissionToOverwrite(fileName, copyTo, data.Name))
                        {
                            listToCopy.Add(new CopyFile(file.LocalPath, copyTo, null));
                        }
                    }
                    else
                    {
                        listToCopy.Add(new CopyFile(file.LocalPath, copyTo, null));
                    }
                }
                else
                {
                    // remove duplicates
                    bool skip = false;
                    string folderFullPath = FileUtilities.GetFullPath(folder);
                    foreach (DataFile dataFile in folder.Elements)
                    {
                        string dataFileFullPath = FileUtilities.GetFullPath(dataFile);
                        if (string.Equals(Path.GetFileName(dataFileFullPath), fileName, StringComparison.InvariantCultureIgnoreCase))
                        {
                            if (AskForPermissionToOverwrite(fileName, dataFileFullPath, data.Name))
                            {
                                listToCopy.Add(new CopyFile(file.LocalPath, dataFileFullPath, folder));
                            }
                            skip = true;
                            break;
                        }
                        else if (dataFile.DataFileType == DataFileType.Datamodel
                            && folder.FolderTypeId == 1
                            && Regex.IsMatch(fileName, data.ExpectedDatamodelName, RegexOptions.IgnoreCase))
                        {
                            // On Yes, the old datamodel is removed from the main container and
                            // then from disk, and scanning continues. On No, the incoming file is
                            // skipped.
                            if (MessageBox.Show(string.Format("{0}: {1}", dataFile.Name, LanguageResources.GetString("AreYouSureYouWantToDelete")),
                                LanguageResources.GetString("Px30ExtendedPlatform"), MessageBoxButtons.YesNo) == DialogResult.Yes)//delete current dmod and continue
                            {
                                try
                                {
                                    string fullPathName = FileUtilities.GetFullPath(dataFile);
                                    mDataFacade.MainContainer.Delete(dataFile, true);
                                    File.Delete(fullPathName);
                                }
                                catch (Exception exception)
                                {
                                    // A failed delete is logged, and skip makes sure the incoming
                                    // file is not copied next to the old datamodel.
                                    EventLogger.Instance.WriteException(exception);
                                    skip = true;
                                    continue;
                                }
                            }
                            else
                            {
                                skip = true;
                            }
                        }
                    }
                    // The file is added only when no same-named element was found and no needed
                    // delete was refused or failed.
                    if (!skip)
                    {
                        // The target is the folder's full path plus the received file name, with
                        // the folder passed along with it.
                        listToCopy.Add(new CopyFile(file.LocalPath, Path.Combine(folderFullPath, fileName), folder));
                    }
                }
            }
            return listToCopy;
        }

        /// <summary>
        /// Returns an empty string when the user cancels. PrepareFileForCopying treats that as
        /// "skip files without a folder".
        /// </summary>
        private static string RequestForDestinationFolder()
        {
            string pickOtherFolder = string.Empty;
            using (FolderBrowserDialog browser = new FolderBrowserDialog())
            {
                browser.Description = LanguageResources.GetString("PleaseSelectTheDestinationFolder");
                browser.ShowNewFolderButton = true;
                if (browser.ShowDialog() == DialogResult.OK)
                {
                    pickOtherFolder = browser.SelectedPath;
                }
            }
            return pickOtherFolder;
        }

        /// <summary>
        /// Returns true only when the user answers Yes to the localized prompt naming the device
        /// and the existing path.
        /// </summary>
        private bool AskForPermissionToOverwrite(string filename, string path, string devicename)
        {
            string message = string.Format(LanguageResources.GetString("AFileOfTheSameNameAlreadyExistsForDevice"), devicename, path);
            if (DialogResult.Yes == StudioMessageBox.Show(message, LanguageResources.GetString("Px30ExtendedPlatform"), MessageBoxButtons.YesNo))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Deletes the selected remote paths, then lists currentPath again to refresh the view.
        /// Level is left unchanged.
        /// </summary>
        public void DeleteFiles(List<ExtPlatformDirectoryInfo> elementsToDelete)
        {
            List<string> listToDelete = new List<string>();
            foreach (ExtPlatformDirectoryInfo element in elementsToDelete)
            {
                listToDelete.Add(element.RemotePath);
            }
            // The delete worker's result is not checked, so the refresh below runs in every case.
            Delete(listToDelete);

            ReadPath(this.currentPath);
            if (readPathOperationSuccess)
            {
                mView.FolderChanged(this.mReadResults);
            }
        }

        /// <summary>
        /// Lists a remote path with the worker chosen by mMode. currentPath and mReadResults change
        /// only on success. After a failure, the previous listing stays in place and the flag is
        /// false.
        /// </summary>
        private void ReadPath(string path)
        {
            this.readPathOperationSuccess = false;
            using (ExtPlatformDirectoryInfoWorker readPathWorker = new ExtPlatformDirectoryInfoWorker(mProxyConnection, mDataFacade,
                mMode == ExtPlatformDownloadMode.Custom ?
                ExtPlatformDirectoryInfoWorker.DirectoryInfoWorkerOperation.OpenCustom :
                ExtPlatformDirectoryInfoWorker.DirectoryInfoWorkerOperation.OpenDefault, path))
            {
                ProgressDialog.Create(LanguageResources.GetString("RetrievingDirectoryListing"), LanguageResources.GetString("PleaseWait"), readPathWorker, true).Start();
                if (!readPathWorker.Succeeded)
                {
                    return;
                }
                this.readPathOperationSuccess = true;
                this.currentPath = path;
                this.mReadResults = readPathWorker.ResultList;
            }
        }

        /// <summary>
        /// Removes the last path segment by finding where Path.GetFileName's result last occurs.
        /// For example, "/data/logs" gives "logs" at index 6, so the result is "/data/" with its
        /// trailing separator.
        /// </summary>
        private string GetParentPath(string path)
        {
            int endIndex = path.LastIndexOf(Path.GetFileName(path));
            return path.Substring(0, endIndex);
        }

        private void Delete(List<string> paths)
        {
            using (ExtPlatformDeleteFilesWorker deleteWorker = new ExtPlatformDeleteFilesWorker(mProxyConnection, mDataFacade, paths))
            {
                ProgressDialog.Create(LanguageResources.GetString("DeletingFiles"), LanguageResources.GetString("PleaseWait"), deleteWorker, true).Start();
                bool successed = deleteWorker.Succeeded;
            }
        }

        /// <summary>
        /// Custom mode uses the customized extract worker, and any other mode uses the default one.
        /// Either way the method returns the worker's ResultList on success, or null with
        /// downloadOperationSuccess left false.
        /// </summary>
        private List<ExtPlatformReceivedFileSpec> Download(List<AbstractExtPlatformExtractWorker.RemoteLocalPath> elementToDownload)
        {
            this.downloadOperationSuccess = false;
            if (mMode == ExtPlatformDownloadMode.Custom)
            {
                using (ExtPlatformExtractCustomizedFilesWorker extractWorker = new ExtPlatformExtractCustomizedFilesWorker(mProxyConnection, mDataFacade, elementToDownload))
                {
                    ProgressDialog.Create(LanguageResources.GetString("ExtractingDataFromDevice"), LanguageResources.GetString("PleaseWait"), extractWorker, true).Start();
                    if (!extractWorker.Succeeded)
                    {
                        return null;
                    }
                    this.downloadOperationSuccess = true;
                    return extractWorker.ResultList;
                }
            }
            using (ExtPlatformExtractDefaultFilesWorker extractWorker = new ExtPlatformExtractDefaultFilesWorker(mProxyConnection, mDataFacade, elementToDownload))
            {
                ProgressDialog.Create(LanguageResources.GetString("ExtractingDataFromDevice"), LanguageResources.GetString("PleaseWait"), extractWorker, true).Start();
                if (!extractWorker.Succeeded)
                {
                    return null;
                }
                this.downloadOperationSuccess = true;
                return extractWorker.ResultList;
            }
        }
    }
}
