/*
 * Presenter that links a DNP3 document view to its file wrapper, running file reads and writes on
 * one BackgroundWorker so the UI thread stays free. Each entry method starts the worker only when
 * it is idle, after putting the view into a busy state; the mode passed as the worker argument is
 * kept in mCurrentMode so the completion handler knows which outcome to report and which view
 * state to restore. The wrapper's progress events are turned into percentages and relayed through
 * the worker to the view. The file proxy decides whether the document is external, and an external
 * file that was never saved is deleted on close or after a successful save under a new name.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Driver.File;
using Studio.Data.Library;
using Studio.Data.Library.File;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using Studio.View.Library;

namespace Studio.View.Module.Document
{
    public class DocumentDNP3Presenter : GenericPresenter<IDocumentDNP3View>
    {
        /// <summary>
        /// Only one value is ever passed to the worker at a time, so the bit values are used as
        /// plain modes rather than combined.
        /// </summary>
        [Flags]
        private enum WorkMode
        {
            Stop = 0,

            Read = 1,
            Write = 2,

            Send = 4,
            Extract = 8,

            SendSingle = 16,
            ExtractSingle = 32
        }

        /// <summary>
        /// The single worker for every operation; its IsBusy state gates each entry method and the
        /// waits in OnClose, Dispose and SaveData.
        /// </summary>
        private BackgroundWorker mWorker;
        private AFileSetting mFileWrapper;
        private IFileProxy mFileProxy;
        private bool mIsModified;
        private bool mIsExternalFile;
        /// <summary>
        /// Once true, the external file on disk is kept, so OnClose and SaveData skip deleting it.
        /// </summary>
        private bool mIsExternalFileSaved;
        /// <summary>
        /// Written on the worker thread in OnWork and read on the UI thread in OnWorkComplete to
        /// choose the result message.
        /// </summary>
        private WorkMode mCurrentMode;
        /// <summary>
        /// The element targeted by a single send or extract; every send or extract completion sets
        /// it back to null.
        /// </summary>
        private ASettingElement mOperatingElement;
        /// <summary>
        /// Set only by a completed Write, so SaveData can tell whether the file exists under its
        /// new name before deleting the old one.
        /// </summary>
        private bool mLastWriteSucceeded;

        internal bool IsExternalFile
        {
            get
            {
                return mIsExternalFile;
            }
        }

        internal IFileProxy FileProxy
        {
            get
            {
                return mFileProxy;
            }
            set
            {
                mFileProxy = value;
                OnSetFileProxy(value);
            }
        }

        /// <summary>
        /// A proxy counts as external when it is of the external proxy type, or has no data, or its
        /// data has no parent; an external proxy that is not temporary is treated as already saved.
        /// A null proxy leaves both flags as they were.
        /// </summary>
        private void OnSetFileProxy(IFileProxy proxy)
        {
            if (proxy == null)
            {
                return;
            }
            if (proxy is IExternalFileProxy || proxy.TypedData == null || proxy.TypedData.Parent == null)
            {
                mIsExternalFile = true;
                IExternalFileProxy extProxy = proxy as IExternalFileProxy;
                if (extProxy != null && !extProxy.IsTemporary)
                {
                    mIsExternalFileSaved = true;
                }
            }
        }

        public AFileSetting FileWrapper
        {
            get
            {
                return mFileWrapper;
            }
            // The progress subscription moves from the old wrapper to the new one, so only the
            // current wrapper can drive the progress bar; assigning null just detaches it.
            set
            {
                if (mFileWrapper != null)
                {
                    mFileWrapper.ProgressChanged -= new EventHandler<AProgressMonitorEventArgs>(OnSettingsFileProgressChanged);
                }
                mFileWrapper = value;
                if (mFileWrapper != null)
                {
                    mFileWrapper.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(OnSettingsFileProgressChanged);
                }
            }
        }

        internal DocumentDNP3Presenter(IDocumentDNP3View view)
            : base(view)
        {
            mWorker = new BackgroundWorker();
            mWorker.DoWork += new DoWorkEventHandler(OnWork);
            mWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(OnWorkComplete);
            mWorker.ProgressChanged += new ProgressChangedEventHandler(OnProgressChanged);
            mWorker.WorkerSupportsCancellation = true;
            mWorker.WorkerReportsProgress = true;
        }

        /// <summary>
        /// Messages are pumped while the worker is busy so its completion, which is posted back to
        /// this thread, can run before the worker and wrapper are disposed.
        /// </summary>
        protected override void Dispose(bool dispose)
        {
            if (dispose)
            {
                if (mWorker != null)
                {
                    while (mWorker.IsBusy) { Application.DoEvents(); }
                    mWorker.Dispose();
                }

                if (FileWrapper != null)
                {
                    FileWrapper.Dispose();
                    FileWrapper = null;
                }
            }
            base.Dispose(dispose);
        }

        /// <summary>
        /// Registers this document's proxy against its form among the open files, then broadcasts
        /// so other parts of the application see the new selection.
        /// </summary>
        internal void OnLoad()
        {
            FilesManager.OpenFiles.Add(FileProxy, ViewInstance as System.Windows.Forms.Form);
            DataFacade.BroadcastSelection();
        }

        internal void OnClose()
        {
            // Waits, pumping messages, until any running read or write has finished before files
            // are deleted or the wrapper is disposed.
            while (IsWorking) { Application.DoEvents(); }

            // An external file that was never saved is removed together with its companion .dscp
            // file; the flag is raised first so a second close does not try again.
            if (!mIsExternalFileSaved && mIsExternalFile)
            {
                string file = FileProxy.Path;
                mIsExternalFileSaved = true;
                System.IO.File.Delete(file);
                System.IO.File.Delete(Path.ChangeExtension(file, ".dscp"));
            }

            if (FilesManager != null && FileProxy != null)
            {
                FilesManager.OpenFiles.Remove(FileProxy);
                DataFacade.BroadcastSelection();
            }

            if (FileWrapper != null)
            {
                FileWrapper.Dispose();
                FileWrapper = null;
            }
        }

        internal bool IsModified
        {
            get
            {
                return mIsModified;
            }
            set
            {
                mIsModified = value;
                // The view is told on every assignment, including when a successful write clears
                // the flag.
                ViewInstance.MarkAsModified(mIsModified);
            }
        }

        internal bool IsWorking
        {
            get
            {
                return mWorker.IsBusy;
            }
        }

        internal bool AllowSettingsSend(ASettingElement[] elements)
        {
            return (FileWrapper != null
                && FileWrapper.AllowSettingsSend(elements));
        }

        internal bool AllowSettingsExtract(ASettingElement[] elements)
        {
            return (FileWrapper != null
                && FileWrapper.AllowSettingsExtract(elements));
        }

        internal string Header
        {
            get
            {
                if (FileWrapper != null)
                {
                    return FileWrapper.UserHeaderDescription;
                }
                return string.Empty;
            }
            set
            {
                if (FileWrapper != null)
                {
                    FileWrapper.UserHeaderDescription = value;
                }
            }
        }

        /// <summary>
        /// Scales wrapper progress to a percentage, e.g. 30 of 120 gives 3000 / 120 = 25.
        /// ReportProgress throws when progress reporting is off, and the handler turns it back on;
        /// any exception here, including a zero ProgressMax, is caught and that report is dropped.
        /// </summary>
        private void OnSettingsFileProgressChanged(object sender, AProgressMonitorEventArgs e)
        {
            try
            {
                if (mWorker.IsBusy)
                {
                    mWorker.ReportProgress((e.ProgressCurrent * 100) / e.ProgressMax);
                }
            }
            catch (Exception)
            {
                mWorker.WorkerReportsProgress = true;
            }
        }

        /// <summary>
        /// The wrapper is told first so the operation it is running can stop; CancelAsync only sets
        /// the worker's pending flag, which OnWork does not read.
        /// </summary>
        internal void CancelWork()
        {
            FileWrapper.ActionCanceled(this, EventArgs.Empty);
            mWorker.CancelAsync();
        }

        private void OnWork(object sender, DoWorkEventArgs e)
        {
            mWorker.WorkerSupportsCancellation = true;
            mWorker.WorkerReportsProgress = true;
            int status = -1;

            // A null argument keeps the mode from the previous run.
            if (e.Argument != null)
            {
                mCurrentMode = (WorkMode)e.Argument;
            }

            // Read calls the wrapper's Read and Write its ForceWrite. The status is stored in
            // finally, so even after a logged exception e.Result holds an int, starting at -1,
            // that OnWorkComplete can unbox.
            try
            {
                switch (mCurrentMode)
                {
                    case WorkMode.Read:
                        status = FileWrapper.Read();
                        break;
                    case WorkMode.Write:
                        status = FileWrapper.ForceWrite();
                        break;
                }
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
            }
            finally
            {
                e.Result = status;
            }
        }

        private void OnWorkComplete(object sender, RunWorkerCompletedEventArgs e)
        {
            string errorMessage = string.Empty;
            // A status of 0 counts as success everywhere below; any other value selects the mode's
            // error message.
            int errorCode = (int)e.Result;

            switch (mCurrentMode)
            {
                case WorkMode.Read:
                    if (errorCode != 0)
                    {
                        errorMessage = LanguageResources.GetString("CannotReadFile");
                    }
                    else
                    {
                        // Only a successful read pushes the header and settings to the view.
                        ViewInstance.ShowData(Header, FileWrapper.SettingsCollection);
                    }
                    break;
                case WorkMode.Write:
                    mLastWriteSucceeded = errorCode == 0;
                    if (errorCode != 0)
                    {
                        errorMessage = LanguageResources.GetString("CannotWriteFile");
                    }
                    else
                    {
                        IsModified = false;
                    }
                    break;
                case WorkMode.Send:
                case WorkMode.SendSingle:
                    mOperatingElement = null;
                    if (errorCode != 0)
                    {
                        errorMessage = LanguageResources.GetString("CannotSendFile");
                    }
                    break;
                case WorkMode.ExtractSingle:
                    // The view is refreshed whether or not the single extract succeeded.
                    ViewInstance.UpdateView();
                    mOperatingElement = null;
                    if (errorCode != 0)
                    {
                        errorMessage = LanguageResources.GetString("CannotExtractSettings");
                    }
                    break;
                case WorkMode.Extract:
                    mOperatingElement = null;
                    if (errorCode != 0)
                    {
                        errorMessage = LanguageResources.GetString("CannotExtractSettings");
                    }
                    break;
            }

            if (FileWrapper != null)
            {
                // Clears any cancel request on the wrapper so it does not carry over into the next
                // run.
                FileWrapper.ResetCancel();
            }
            // The last argument is true here and false when an operation starts.
            ViewInstance.SetViewState(errorCode == 0, errorMessage, true);
        }

        private void OnProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            ViewInstance.SetProgress(e.ProgressPercentage, 100);
        }

        /// <summary>
        /// Like the other start methods, this does nothing while the worker is busy, so a second
        /// request is silently dropped.
        /// </summary>
        internal void LoadData()
        {
            if (!mWorker.IsBusy)
            {
                ViewInstance.SetViewState(false, LanguageResources.GetString("Loading"), false);
                mWorker.RunWorkerAsync(WorkMode.Read);
            }
        }

        internal void SaveData()
        {
            if (!mWorker.IsBusy)
            {
                ViewInstance.SetViewState(false, LanguageResources.GetString("Saving"), false);
                mWorker.RunWorkerAsync(WorkMode.Write);
            }
        }

        /// <summary>
        /// Saves under a new name in the directory of the current file and updates the project
        /// tree.
        /// </summary>
        internal void SaveData(string name, string description)
        {
            string oldPath = Path.GetDirectoryName(FileProxy.Path);
            SaveData(oldPath, name, description, true);
        }

        /// <summary>
        /// The old path is captured before the proxy is swapped, because it is needed afterwards to
        /// delete an unsaved external file.
        /// </summary>
        internal void SaveData(string path, string name, string description, bool updateStudio)
        {
            string oldFilePath = FileProxy.Path;

            FileWrapper.FileName = name;
            FileWrapper.FilePath = path;

            // Save.
            mLastWriteSucceeded = false;
            // A fresh false here means a skipped or failed write can never reuse an earlier
            // success.
            SaveData();
            // Blocks by pumping messages until the write completes, so mLastWriteSucceeded and
            // IsModified are set before they are read below.
            while (mWorker.IsBusy) { Application.DoEvents(); }

            if (updateStudio)
            {
                // Remove the current proxy and create a new one for the new name.
                DataFile oldFile = FileProxy.Data as DataFile;
                // The project entry is cloned, renamed and inserted under the same parent as the
                // old entry.
                DataFile file = oldFile.Clone() as DataFile;
                file.Name = name;
                file.Description = description;

                DataFacade.MainContainer.Insert(file, FileProxy.Data.Parent);

                // If the old proxy is still registered, the open-files entry moves to the proxy
                // for the new file; setting FileProxy also re-runs the external check for it.
                if (DataFacade.Proxies.Contains(FileProxy))
                {
                    FilesManager.OpenFiles.Remove(FileProxy);
                    FileProxy = DataFacade.Proxies[file] as IFileProxy;
                    FilesManager.OpenFiles.Add(FileProxy, ViewInstance as System.Windows.Forms.Form);
                    SelectRelatedElement();
                }
            }

            // The original external file and its .dscp companion are deleted only after the write
            // succeeded; delete errors are ignored.
            if (mLastWriteSucceeded && !mIsExternalFileSaved && mIsExternalFile)
            {
                mIsExternalFileSaved = true;
                try
                {
                    System.IO.File.Delete(oldFilePath);
                    System.IO.File.Delete(Path.ChangeExtension(oldFilePath, ".dscp"));
                }
                catch { }
            }
        }

        internal void UploadData()
        {
            if (!mWorker.IsBusy)
            {
                ViewInstance.SetViewState(false, LanguageResources.GetString("Sending"), false);
                mWorker.RunWorkerAsync(WorkMode.Send);
            }
        }

        internal void DownloadData()
        {
            if (!mWorker.IsBusy)
            {
                ViewInstance.SetViewState(false, LanguageResources.GetString("Extract"), false);
                mWorker.RunWorkerAsync(WorkMode.Extract);
            }
        }

        internal void UploadData(ASettingElement element)
        {
            if (!mWorker.IsBusy)
            {
                mOperatingElement = element;
                ViewInstance.SetViewState(false, LanguageResources.GetString("Sending"), false);
                mWorker.RunWorkerAsync(WorkMode.SendSingle);
            }
        }

        internal void DownloadData(ASettingElement element)
        {
            if (!mWorker.IsBusy)
            {
                mOperatingElement = element;
                ViewInstance.SetViewState(false, LanguageResources.GetString("Extract"), false);
                mWorker.RunWorkerAsync(WorkMode.ExtractSingle);
            }
        }

        /// <summary>
        /// Selects this document's proxy in the project; external or missing proxies are left out
        /// because they have no place in the tree.
        /// </summary>
        internal void SelectRelatedElement()
        {
            if (FileProxy == null || FileProxy is IExternalFileProxy)
            {
                return;
            }
            DataFacade.SelectedElement = FileProxy;
        }
    }
}
