/*
 * Runs background jobs for courier settings files. One reads a settings file into an open
 * SettingsDocument and asks the user before showing a file whose companion data is missing. One
 * converts a target file against a reference file and writes the target back. The others extract a
 * DR list, a binary PSL file or a DNP3 file from a device. The extract workers scale the file
 * objects' progress counts to percentages and forward cancellation to the file that is working.
 */
using Studio.Data.Driver.File;
using Studio.Data.Driver.Courier;

namespace Studio.Data.Facade.Workers
{
    using System;
    using System.Collections.Generic;
    using System.Text;
    using System.Windows.Forms;
    using Studio.Infrastructure;
    using Studio.Logger;
    using Studio.View.Module.Document.SettingsDocumentWorkers.Enums;
    using Studio.View.Module.Document.SettingsDocumentWorkers.Validators;
    using System.ComponentModel;
    using Studio.View.Module.Document;
    using Melrovex.Globalization;
    using Studio.Data.Driver;
    using Studio.Data.Library;
    using Studio.Data.Driver.File;
    using Studio.Data.Driver.Courier;
    using Studio.MsgBox;




    /// <summary>
    /// Reads the bound settings file on a background thread, then on completion either shows its
    /// header and settings in the document or shows a message, closing the document on cancellation
    /// or on a refused CheckSupport. The constructor ties the document's progress and cancel hooks
    /// to this worker, so each instance serves one document.
    /// </summary>
    public class CourierSettingsDocumentReadFromFile : SettingsDocumentFileWorkerWithMessages
    {
        #region Private variables

        /// <summary>
        /// Error flags gathered in OnDoWork and read in OnRunWorkerCompleted; flags are OR-ed, so a
        /// validator flag and a read flag can both be set. Reset to None at the start of each run.
        /// </summary>
        private WorkerReadError mWorkStatus;

        /// <summary>
        /// le document associé
        /// </summary>
        private SettingsDocument mViewInstance;
        
        /// <summary>
        /// Court avec le fichier lu
        /// </summary>
        private SettingsFileValidator mSettingsFileValidator;

        /// <summary>
        /// Optional callback run after a successful display so the freshly loaded document does not
        /// count as modified; may be null.
        /// </summary>
        private MarkAsNonModified markAsNonModifiedMethod;

        #endregion Private variables

        /// <summary>
        /// viewInstance must be a SettingsDocument: both the base call and the field assignment
        /// cast it, so any other ISettingsDocumentView throws InvalidCastException here.
        /// </summary>
        public CourierSettingsDocumentReadFromFile(AFileSetting fileWrapper, ISettingsDocumentView viewInstance,
            SettingsFileValidator settingsFileValidator, MarkAsNonModified markAsNonModified)
            : base(fileWrapper, ((SettingsDocument)viewInstance).SetProgress)
        {
            mViewInstance = (SettingsDocument)viewInstance;
            // Lets the user stop this read from the document.
            mViewInstance.SetupCancel(Cancel);
            mSettingsFileValidator = settingsFileValidator;
            markAsNonModifiedMethod = markAsNonModified;
        }


        protected override void OnDoWork(DoWorkEventArgs e)
        {
            mWorkStatus = WorkerReadError.None;
            // Binds the settings file to progress reporting; the binding is released with false at
            // the end of OnRunWorkerCompleted.
            BindSettingsFileWithProgress(true);

            // Stays -1 when validation fails or an exception is thrown before Read returns, so
            // those runs never reach a status of 0.
            int res = -1;
            try
            {
                // Check can add flags to mWorkStatus through the ref; a false result skips the
                // read.
                if (mSettingsFileValidator.Check(ref mWorkStatus))
                {
                    res = FileSetting.Read();
                    if (res != (int)AFileIO.tagError.ERR_OK)
                    {
                        // A return code of 10 is recorded as an aborted operation and any other
                        // non-OK code as a failure; StatusToMessage later picks the message from
                        // these flags.
                        if (res == 10)
                        {
                            mWorkStatus |= WorkerReadError.OperationAborted;
                        }
                        else
                        {
                            mWorkStatus |= WorkerReadError.OperationFail;
                        }
                    }
                }
            }
            catch (Exception ex)
            {   // last resort, no file opening...
                // An exception marks the read as failed and is logged, and is not rethrown from
                // the worker.
                mWorkStatus |= mWorkStatus = WorkerReadError.OperationFail;
                EventLogger.Instance.WriteException(ex);
            }
            finally
            {
                // A pending cancellation wins even if the read finished, so the completion handler
                // takes its aborted branch; the result is set on every path.
                if (CancellationPending)
                    e.Cancel = true;
                e.Result = res;
            }
            base.OnDoWork(e);
        }

        /// <summary>
        /// Three outcomes: no flags and CheckSupport true shows the data; an error flag shows its
        /// message and keeps the document open; a refused CheckSupport or a cancellation shows a
        /// message, forces status -1 and closes the document.
        /// </summary>
        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            string mWorkerMessage = string.Empty;
            int mWorkerStatus = -1;
            bool mCloseForm = false;

            if (!e.Cancelled)
            {
                // e.Result is read only when not cancelled; it holds the code from Read, or -1.
                mWorkerStatus = (int)e.Result;
                if (mWorkStatus != WorkerReadError.None)
                {
                    mWorkerMessage = StatusToMessage(mWorkStatus);
                }
                else
                    if (CheckSupport()==true)
                    {
                        // Shows the header and settings only after the user has accepted any
                        // missing-file warnings.
                        mViewInstance.ShowData(FileSetting.UserHeaderDescription, FileSetting.SettingsCollection);
                        if (markAsNonModifiedMethod != null)
                            markAsNonModifiedMethod();
                    }
                    else
                    {
                        mWorkerMessage = LanguageResources.GetString("CannotReadFile");
                        mCloseForm = true;
                        // Forces a failure status even though Read succeeded, so SetViewState
                        // reports an error.
                        mWorkerStatus = -1;
                    }
            }
            else
            {
                mWorkerMessage = LanguageResources.GetString("OperationAborted");
                mCloseForm = true;
                mWorkerStatus = -1;
            }

            // Clears the file's cancel state so a later operation on it does not start cancelled.
            FileSetting?.ResetCancel();
            
            // Success means a status of exactly 0; the view state is set before Close.
            mViewInstance.SetViewState(mWorkerStatus == 0, mWorkerMessage, true);
            if (mCloseForm)
                mViewInstance.Close();
            
            // Releases the progress binding made in OnDoWork.
            BindSettingsFileWithProgress(false);
            base.OnRunWorkerCompleted(e);
        }

        /// <summary>
        /// Returns false when the file is not an ACourierFile, when the user answers No (No is the
        /// default button), or after a logged exception, and true otherwise. SET, DBF and RDF are
        /// checked in that order: a missing SET decides at once, while an accepted missing DBF
        /// falls through, so a file missing both DBF and RDF shows two prompts.
        /// </summary>
        public bool CheckSupport()
        {
            try
            {

                // Message boxes are parented to the active form that the application controller
                // reports.
                Form form = ServicesManager.Get<IApplicationController>().GetActiveForm();

                ACourierFile file = FileSetting as ACourierFile;
                if (file == null)
                {
                    StudioMessageBox.Show (form, LanguageResources.GetString("ThisFileIsNotCourierSettingsFileAndCannotBeDisplayed"), LanguageResources.GetString("Warning"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return false;
                }
                bool soloSET = file.MissingSET;
                bool soloDBF = file.MissingDBF;
                bool soloRDF = file.MissingRDF;

                if (soloSET)
                {
                    if (StudioMessageBox.Show (form,  LanguageResources.GetString("DeviceDefaultsOrDependencyCouldNotBeLoadedFileWillBeOpenedForRestrictedEditing") + "\n\n" + LanguageResources.GetString("DoYouStillWishToOpenThisFileForEditing"),
                                         LanguageResources.GetString("Warning"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) ==
                         DialogResult.No)
                    {
                        return false;
                    }
                    else
                        return true;
                }

                if (soloDBF)
                {
                    // The missing file name is the file type followed by NAV.DBF, e.g. type "X"
                    // gives "XNAV.DBF".
                    if (StudioMessageBox.Show (form, LanguageResources.GetString("ThisFileCannotBeFound") + ": " + file.Type + "NAV.DBF\n" + LanguageResources.GetString("TheEditingOfThisFileAndSendingItToTheDeviceMayNotOperateInTheNormalWay") + "\n\n" + LanguageResources.GetString("DoYouStillWishToOpenThisFileForEditing"),
                                         LanguageResources.GetString("Warning"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) ==
                         DialogResult.No)
                    {
                        return false;
                    }
                }

                if (soloRDF)
                {
                    if (StudioMessageBox.Show (form, string.Format("{0} ({1})\r\n\r\n{2}", LanguageResources.GetString("DeviceDefaultsOrDependencyCouldNotBeLoadedFileWillBeOpenedForRestrictedEditing"), LanguageResources.GetString("RDFFileSupportingThisFileIsMissing"), LanguageResources.GetString("DoYouStillWishToOpenThisFileForEditing")),
                                                LanguageResources.GetString("Warning"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) ==
                       DialogResult.No)
                    {
                        return false;
                    }
                    else 
                        return true;
                }
                // Reached when nothing is missing, or only DBF was missing and the user accepted.
                return true;
            }
            catch(Exception except)
            {
                 EventLogger.Instance.WriteException(except);
            }
            // Reached only after an exception; opening is refused.
            return false;
        }

    }

    /// <summary>
    /// Reads a reference file and a target file, converts the target with both, reports the
    /// converter's messages and writes the target back. Each file object and the converter get
    /// progress and cancel wiring before their step runs.
    /// </summary>
    public class ConvertCourierSettingsFileWorker : BackgroundOperation
    {
        /// <summary>
        /// Supplies the directory and name of the reference file.
        /// </summary>
        private IFileProxy referenceProxy;
        /// <summary>
        /// The data models are assigned to the two files before they are read.
        /// </summary>
        private string referenceDataModel;
        private string targetPath;
        private string targetDataModel;

        public ConvertCourierSettingsFileWorker(IFileProxy proxy, string proxyDataModel, string path, string pathDataModel)
        {
            referenceProxy = proxy;
            referenceDataModel = proxyDataModel;
            targetPath = path;
            targetDataModel = pathDataModel;
        }

        /// <summary>
        /// Warning also counts as converted. Only Error (a failed conversion) reports false.
        /// </summary>
        public bool Converted
        {
            get { return (Status != BackgroundOperationStatus.Error); }
        }

        protected override void OnDoWork(System.ComponentModel.DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            try
            {
                // Set when the report shows ConvertedAlignedToStep values; a finished conversion
                // then ends as Warning instead of plain success.
                bool mBinReference = false;

                // The using blocks nest, so the reference stays open through the conversion and
                // every early return disposes what was created.
                using (ACourierFile reference = new ACourierFile())
                {
                    reference.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(OnConversionProgressChanged);
                    // The directory comes from the proxy path and the name from the proxy, e.g. a
                    // path "C:\a\b.set" gives FilePath "C:\a".
                    reference.FilePath = System.IO.Path.GetDirectoryName(referenceProxy.Path);
                    reference.FileName = referenceProxy.Name;
                    reference.DataModel = referenceDataModel;
                    // Cancelling the operation calls the file's ActionCanceled; the handler stays
                    // subscribed for the life of the operation.
                    OperationCanceled += new EventHandler(reference.ActionCanceled);

                    ChangeMessage(string.Format("{0}: {1}", Melrovex.Globalization.LanguageResources.GetString("ReadingReferenceFile"), reference.FileName));
                    // Each failed step sets Succeeded false and returns; the using blocks then
                    // dispose the files.
                    if (reference.Read() != (int)AFileIO.tagError.ERR_OK)
                    {
                        ChangeMessage(Melrovex.Globalization.LanguageResources.GetString("ErrorWhileReadingReferenceFile"));
                        Succeeded = false;
                        return;
                    }
                    // Cancellation is checked separately after the return code.
                    if (reference.IsProccessCanceled())
                    {
                        ChangeMessage(Melrovex.Globalization.LanguageResources.GetString("OperationAborted"));
                        Succeeded = false;
                        return;
                    }

                    using (ACourierFile target = new ACourierFile())
                    {
                        target.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(OnConversionProgressChanged);
                        target.FilePath = System.IO.Path.GetDirectoryName(targetPath);
                        // The target path is split into directory and file name.
                        target.FileName = System.IO.Path.GetFileName(targetPath);
                        target.DataModel = targetDataModel;
                        OperationCanceled += new EventHandler(target.ActionCanceled);

                        ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("ReadingTargetFile"), target.FileName));
                        if (target.Read() != (int)AFileIO.tagError.ERR_OK)
                        {
                            ChangeMessage(Melrovex.Globalization.LanguageResources.GetString("ErrorWhileReadingTargetFile"));
                            Succeeded = false;
                            return;
                        }
                        if (target.IsProccessCanceled())
                        {
                            ChangeMessage(Melrovex.Globalization.LanguageResources.GetString("OperationAborted"));
                            Succeeded = false;
                            return;
                        }

                        using (ACourierFileConverter convert = new ACourierFileConverter())
                        {
                            convert.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(OnConversionProgressChanged);
                            convert.ReferenceFile = reference;
                            convert.TargetFile = target;
                            OperationCanceled += new EventHandler(convert.ActionCanceled);

                            ChangeMessage(string.Format("{0}...", Melrovex.Globalization.LanguageResources.GetString("ConvertingFile")));
                            // Convert returns nothing; cancellation and results are read from the
                            // converter afterwards.
                            convert.Convert();

                            if (convert.IsProccessCanceled())
                            {
                                ChangeMessage(Melrovex.Globalization.LanguageResources.GetString("OperationAborted"));
                                Succeeded = false;
                                return;
                            }

                            // Detail lines of the report are shown as warnings and status lines as
                            // stop messages.
                            List<string> detailMessages = new List<string>();
                            convert.Report.LogDetails(detailMessages);
                            foreach (string message in detailMessages)
                                ChangeMessage(message, MessageBoxIcon.Warning);

                            List<string> infoMessages = new List<string>();
                            convert.Report.LogStatus(infoMessages);
                            if (convert.Report.ConvertedAlignedToStep != 0)
                                mBinReference = true;
                            foreach (string message in infoMessages)
                                ChangeMessage(message, MessageBoxIcon.Stop);

                            ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("WritingTargetFile"), target.FileName));
                            // The target is written only after a conversion that was not
                            // cancelled.
                            if (target.Write() != (int)AFileIO.tagError.ERR_OK)
                            {
                                ChangeMessage(Melrovex.Globalization.LanguageResources.GetString("ErrorWhileWritingTargetFile"));
                                Succeeded = false;
                                return;
                            }
                        }
                    }
                }


                // Warning stands in place of Succeeded; Converted still reports true because only
                // Error counts as failure.
                if (mBinReference)
                {
                    Status = BackgroundOperationStatus.Warning;
                }
                else
                {
                    Succeeded = true;
                }
            }
            catch (Exception except)
            {
                // Logged and not rethrown.
                EventLogger.Instance.WriteException(except);
            }
        }

        /// <summary>
        /// Scales the current and maximum counts to a percentage with integer division, e.g. 30 of
        /// 120 gives 25; reported only while busy.
        /// </summary>
        private void OnConversionProgressChanged(object sender, AProgressMonitorEventArgs e)
        {
            if (IsBusy)
                ReportProgress((e.ProgressCurrent * 100) / e.ProgressMax);
        }
    }

    /// <summary>
    /// Gives the base ExtractDRWorker an ACourierDRFile, the list-loading step and extra file-name
    /// date formats.
    /// </summary>
    public class ExtractCourierDRWorker : ExtractDRWorker
    {
        public ExtractCourierDRWorker(string resultPath, IDataFacade facade, Studio.Data.Model.Configuration.DataDevice device, IFileFolderProxy folderProxy, Studio.Data.Facade.FilesManagement.IFilesManager filesManager)
    : base(resultPath, facade, device, folderProxy, filesManager)
        {
            mFile = new ACourierDRFile();
            mFile.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(OnFileProgressChanged);
            RefreshListAfterSave = true;

            // Two date patterns, one with and one without a leading day field, are added to the
            // formats used to read file names.
            string[] dateFormats = new string[]{ "ddddd dd MMMMM yyyy HH:mm:ss", "dd MMMMM yyyy HH:mm:ss" };
            FileNameInputFormats.AddRange(dateFormats);
        }

        /// <summary>
        /// Disposes the file only on an explicit Dispose; the base runs even if that throws.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            try
            {
                // Vider ici les ressources managées.
                if (disposing)
                {
                    if (mFile != null)
                        mFile.Dispose();

                    mFile = null;
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }
        /// <summary>
        /// Downloads the list into a fixed drlist.dat under the user's roaming application data
        /// folder. Returns true only on ERR_OK; exceptions are logged and give false.
        /// </summary>
        protected override bool OnLoadList()
        {
            // Clears an earlier cancel so this load does not stop at once.
            mFile.ResetCancel();
            
            string userLocalAppData = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            mFile.FilePath = System.IO.Path.Combine(userLocalAppData, "Zallanex Electric\\FennoZa S1 Studio\\Studio");

            // A failed folder creation is ignored; Download still runs.
            if (!System.IO.Directory.Exists(mFile.FilePath))
            {
                try
                {
                    System.IO.Directory.CreateDirectory(mFile.FilePath);
                }
                catch(Exception)
                { }
            }

            mFile.FileName = "drlist.dat";
            
            /* File reading */

            try
            {
                int res = mFile.Download();

                // A return of -111 also marks the worker as cancelled.
                if (res == -111)
                    Canceled = true;

                return (res == (int)AFileIO.tagError.ERR_OK);
            }
            catch(Exception except)
            {
                EventLogger.Instance.WriteException(except);
            }
            return false;
           
        }

        /// <summary>
        /// Null when the context object is not an IDisturbance.
        /// </summary>
        protected override IDisturbance GetSingleDRObject()
        {
            return ContextObject as IDisturbance;
        }
    }

    /// <summary>
    /// Downloads a binary PSL file from a connected device into ResultPath.
    /// </summary>
    public class ExtractPSLWorker : AbstractExtractWorker
    {
        /// <summary>
        /// The CRC codes ACourierPSLFile.CrcType takes; NONE (0) is the file's default.
        /// </summary>
        public enum CRCTypes
        {
            NONE = 0,
            LOGIC = 1,
            FULL = 2
        }

        /// <summary>
        /// The caller's group number; the file's Subdomain is one less, e.g. group 1 gives
        /// subdomain 0.
        /// </summary>
        private int mGroup;
        private int mCRCType;
        private IFileFolderProxy mFolderProxy;
        /// <summary>
        /// Set only while a download runs, so OnRunWorkerCanceled can forward the cancel.
        /// </summary>
        private AFileTyped mFile;
        

        public ExtractPSLWorker(string resultPath, IDataFacade facade, IFileFolderProxy folderProxy, Studio.Data.Library.Device.Connection.IConnectionProxy connProxy, int group, int crcType)
            : base(resultPath, facade)
        {
            ConnectionProxy = connProxy;
            mFolderProxy = folderProxy;
            mGroup = group;
            mCRCType = crcType;
            InitErrorListWrapper(mFolderProxy, AErrorListWrapper.ErrorListSource.ErrorListFromDnp3);
        }

        private void AuthorizationCancelled()
        {
            Cancel();
        }

        /// <summary>
        /// Extracts the PSL of the group (1 to 4, the device's subdomain group - 1) with the CRC
        /// type into ResultPath; the file joins the results only when the whole extraction
        /// succeeded, otherwise a partial file is removed.
        /// </summary>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            // Starts as failed, so every early return leaves the worker unsuccessful.
            Succeeded = false;
            if (string.IsNullOrEmpty(ResultPath) || ConnectionProxy == null)
                return;

            Studio.Data.Model.Configuration.DataDevice device = mFolderProxy.Data.GetFirstParentByType<Studio.Data.Model.Configuration.DataDevice>();
            if (device == null)
            {
                ChangeMessage(string.Format("{0}.", LanguageResources.GetString("CannotFindParentDevice")));
                return;
            }

            // The connection is tested before downloading; a failed test is logged and ends the
            // work.
            bool res = TestConnection();
            if (!res)
            {
                LogTestConnection(ConnectionProxy, res);
                return;
            }

            string path = ResultPath;
            ChangeMessage(string.Format("{0} PSL...", LanguageResources.GetString("Extracting")));

            ACourierBinaryPslFile file = new ACourierBinaryPslFile();
            mFile = file;
            try
            {
                file.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(OnFileProgressChanged);
                file.Subdomain = mGroup - 1;
                file.CrcType = mCRCType;
                file.FileName = System.IO.Path.GetFileName(path);
                file.FilePath = System.IO.Path.GetDirectoryName(path);
                // Sets the static security context's device before the download.
                Studio.Data.Security.SecurityContext.DeviceContext = device;
                Succeeded = (file.DownloadExt() == (int)AFileIO.tagError.ERR_OK);
            }
            catch (Exception except)
            {
                EventLogger.Instance.WriteException(except);
                Succeeded = false;
            }
            finally
            {
                // Disposed and cleared in finally, so a late cancel no longer reaches it.
                file.Dispose();
                mFile = null;
            }

            // A download that succeeded is still discarded if the worker was cancelled meanwhile.
            if (Succeeded && !Canceled)
            {
                mResultElements.Add(new Studio.Data.Model.Configuration.DataFile(-1, System.IO.Path.GetFileName(path), mFolderProxy.Data));
            }
            else
            {
                try
                {
                    if (System.IO.File.Exists(path))
                        System.IO.File.Delete(path);
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// Forwards the cancel to the file while a download is active; the base always runs.
        /// </summary>
        protected override void OnRunWorkerCanceled()
        {
            try
            {
                if (mFile != null)
                    mFile.ActionCanceled(this, EventArgs.Empty);
            }
            finally
            {
                base.OnRunWorkerCanceled();
            }
        }

        private void OnFileProgressChanged(object sender, AProgressMonitorEventArgs arg)
        {
            if (IsBusy)
                ReportProgress((arg.ProgressCurrent * 100) / arg.ProgressMax);
        }
    }

    /// <summary>
    /// Downloads a DNP3 file from the device that owns the folder's port, using the port's default
    /// connection, then adds the file to the results or deletes it with its related files.
    /// </summary>
    public class ExtractDNPWorker : AbstractExtractWorker
    {

        private IFileFolderProxy mFolderProxy;
        private ACourierDNPFile mFile;
        private Studio.Data.Facade.FilesManagement.IFilesManager mFilesManager;


        public ExtractDNPWorker(string resultPath, IDataFacade facade, Studio.Data.Facade.FilesManagement.IFilesManager filesManager, IFileFolderProxy folderProxy)
            : base(resultPath, facade)
        {
            mFilesManager = filesManager;
            mFolderProxy = folderProxy;
            
            InitErrorListWrapper(mFolderProxy, AErrorListWrapper.ErrorListSource.ErrorListFromDnp3);

        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            Succeeded = false;
            if (string.IsNullOrEmpty(ResultPath))
                return;

            // The port is looked up first and the device above it; the connection proxy comes from
            // DataFacade.Proxies through the port's DefaultConnection.
            Studio.Data.Model.Configuration.DataDevicePort port = mFolderProxy.Data.GetFirstParentByType<Studio.Data.Model.Configuration.DataDevicePort>();
            if (port == null)
            {
                ChangeMessage(LanguageResources.GetString("CannotFindParentCommunicationPort"));
                return;
            }

            Studio.Data.Model.Configuration.DataDevice device = port.GetFirstParentByType<Studio.Data.Model.Configuration.DataDevice>();
            if (device == null)
            {
                ChangeMessage(string.Format("{0}.", LanguageResources.GetString("CannotFindParentDevice")));
                return;
            }
            Studio.Data.Model.Configuration.DataConnection datacon = port.DefaultConnection;

            if (datacon == null)
            {
                ChangeMessage(LanguageResources.GetString("ConnectionNotFoundPleaseConfigureOne"));
                return;
            }

            // A missing proxy ends the work with no message.
            if (!DataFacade.Proxies.Contains(datacon))
                return;
            Studio.Data.Library.Device.Connection.IConnectionProxy con = (Studio.Data.Library.Device.Connection.IConnectionProxy)DataFacade.Proxies[datacon];
            if (con == null)
                return;

            ConnectionProxy = con;

            bool res = TestConnection();
            if (!res)
            {
                LogTestConnection(con, res);
                return;
            }
            else
                con.Close();
            string path = ResultPath;

            ChangeMessage(string.Format("{0} DNP3...", LanguageResources.GetString("Extracting")));

            mFile = new ACourierDNPFile();
            // FilePath is given the full result path here.
            mFile.FilePath = path;
            /* File writing */
            try
            {
                mFile.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(OnFileProgressChanged);
                mFile.Type = device.Type;
                mFile.Model = device.Model;
                // ENGLISH is used when the device has no language.
                mFile.Language = (string.IsNullOrEmpty(device.Language)) ? "ENGLISH" : device.Language;
                int ret = -1;
                Studio.Data.Security.SecurityContext.DeviceContext = device;
                 // An authentication cancel cancels the whole worker.
                 mFile.SetAuthenticationCancelledCallback(new ACourierDNPFile.AuthenticationCancelled(AuthorizationCancelled));
                 ret = mFile.DownloadFast();
                 Succeeded = (ret == (int)Studio.Data.Driver.File.AFileSetting.tagError.ERR_OK);
            }
            catch (Exception except)
            {
                EventLogger.Instance.WriteException(except);
                Succeeded = false;
            }
            finally
            {
                mFile.Dispose();
                mFile = null;
                // Runs in finally, so the modem hang-up happens after success, failure and
                // exceptions.
                Studio.Data.Facade.Connection.RestrictedConnectionsManager.Instance.ModemConn.HangUpButAsk(con);
            }

            if (Succeeded && !Canceled)
            {
                string filename = System.IO.Path.GetFileName(path);
                Studio.Data.Model.Configuration.DataFile dataFile = new Studio.Data.Model.Configuration.DataFile(-1, filename, mFolderProxy.Data);
                mResultElements.Add(dataFile);
            }
            else
            {
                try
                {
                    if (System.IO.File.Exists(path))
                        System.IO.File.Delete(path);
                }
                catch
                {
                }
                    // On failure, files related to the path for the folder's protocol type are
                    // removed too.
                    mFilesManager.DeleteRelatedFiles(path, mFolderProxy.TypedData.ProtocolType);
            }


        }
        private void AuthorizationCancelled()
        {
            Cancel();
        }

        protected override void OnRunWorkerCanceled()
        {
            try
            {
                if (mFile != null)
                {
                    // Unsubscribing with a new delegate works because delegates compare equal on
                    // target and method.
                    mFile.ProgressChanged -= new EventHandler<AProgressMonitorEventArgs>(OnFileProgressChanged);
                    mFile.ActionCanceled(this, EventArgs.Empty);
                }
            }
            finally
            {
                base.OnRunWorkerCanceled();
            }
        }

        private void OnFileProgressChanged(object sender, AProgressMonitorEventArgs arg)
        {
            try
            {
                // Exceptions while reporting progress are swallowed.
                if (IsBusy)
                    ReportProgress((arg.ProgressCurrent * 100) / arg.ProgressMax);
            }
            catch (Exception)
            {
            }
        }

    }
}
