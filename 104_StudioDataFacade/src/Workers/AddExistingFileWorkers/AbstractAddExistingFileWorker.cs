namespace Studio.Data.Facade.Workers.AddExistingFileWorkers
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.IO;
    using System.Linq;
    using System.Text;
    using System.Text.RegularExpressions;
    using System.Windows.Forms;

    using Melrovex.Globalization;

    using Studio.Data.Driver;
    using Studio.Data.Driver.File;
    using Studio.Data.Facade.FilesManagement;
    using Studio.Data.Library;
    using Studio.Data.Model;
    using Studio.Data.Model.Configuration;
    using Studio.Logger;

    /// <summary>
    /// The abstract add existing file worker.
    /// </summary>
    public abstract partial class AbstractAddExistingFileWorker : BackgroundOperation
    {
        /// <summary>
        /// The m folder proxy.
        /// </summary>
        protected IFileFolderProxy mFolderProxy;

        /// <summary>
        /// The m data facade.
        /// </summary>
        protected IDataFacade mDataFacade;

        /// <summary>
        /// The m files manager.
        /// </summary>
        protected IFilesManager mFilesManager;

        /// <summary>
        /// The m open file name.
        /// </summary>
        protected string mOpenFileName;

        /// <summary>
        /// The data device.
        /// </summary>
        protected DataDevice dataDevice;

        /// <summary>
        /// The data file folder.
        /// </summary>
        protected DataFileFolder dataFileFolder;

        /// <summary>
        /// The user settings name.
        /// </summary>
        protected const string UserSettingsName = "userSettings";

        /// <summary>
        /// The studio properties settings name.
        /// </summary>
        protected const string StudioPropertiesSettingsName = "Studio.Properties.Settings";

        /// <summary>
        /// The transformation list name.
        /// </summary>
        protected const string TransformationListName = "TransformationsList";

        /// <summary>
        /// The m force overwrite.
        /// </summary>
        protected bool mForceOverwrite;

        /// <summary>
        /// The m hide success info messages.
        /// </summary>
        protected bool mHideSuccessInfoMessages;

        /// <summary>
        /// The m result elements.
        /// </summary>
        protected readonly List<IElement> mResultElements = new List<IElement>();

        /// <summary>
        /// Gets or sets a value indicating whether force overwrite files.
        /// </summary>
        public bool ForceOverwriteFiles
        {
            get { return mForceOverwrite; }
            set { mForceOverwrite = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether hide success info messages.
        /// </summary>
        public bool HideSuccessInfoMessages
        {
            get { return mHideSuccessInfoMessages; }
            set { mHideSuccessInfoMessages = value; }
        }

        /// <summary>
        /// Gets the result elements.
        /// </summary>
        public ReadOnlyCollection<IElement> ResultElements
        {
            get { return mResultElements.AsReadOnly(); }
        }

        /// <summary>
        /// The add existing file.
        /// </summary>
        /// <param name="srcFullPath">
        /// The src full path. 
        /// </param>
        /// <param name="dstFullPath">
        /// The dst full path. 
        /// </param>
        protected abstract void AddExistingFile(string srcFullPath, string dstFullPath);

        /// <summary>
        /// The overwrite existing files.
        /// </summary>
        /// <param name="dstFullPath">
        /// The dst full path. 
        /// </param>
        /// <param name="fileProxy">
        /// The file proxy. 
        /// </param>
        /// <returns>
        /// The System.Boolean. 
        /// </returns>
        protected abstract bool OverwriteExistingFiles(string dstFullPath, IFileProxy fileProxy);

        /// <summary>
        /// The check aborting operation conditions.
        /// </summary>
        /// <param name="fileFullPath">
        /// The file full path. 
        /// </param>
        /// <returns>
        /// The System.Boolean. 
        /// </returns>
        protected abstract bool CheckAbortingOperationConditions(string fileFullPath);

        /// <summary>
        /// The get files to overwrite.
        /// </summary>
        /// <param name="dstFullPath">
        /// The dst full path. 
        /// </param>
        /// <param name="protocolType">
        /// The protocol type. 
        /// </param>
        /// <returns>
        /// The System.Collections.Generic.List`1[T -&gt; System.String]. 
        /// </returns>
        protected abstract List<string> GetFilesToOverwrite(string dstFullPath, int protocolType);

        /// <summary>
        /// Initializes a new instance of the <see cref="AbstractAddExistingFileWorker"/> class.
        /// </summary>
        /// <param name="dataFacade">
        /// The data facade. 
        /// </param>
        /// <param name="filesManager">
        /// The files manager. 
        /// </param>
        /// <param name="folderProxy">
        /// The folder proxy. 
        /// </param>
        /// <param name="openFileName">
        /// The open file name. 
        /// </param>
        protected AbstractAddExistingFileWorker(
            IDataFacade dataFacade, 
            IFilesManager filesManager, 
            IFileFolderProxy folderProxy, 
            string openFileName)
        {
            this.mDataFacade = dataFacade;
            this.mFolderProxy = folderProxy;
            this.mFilesManager = filesManager;
            this.mOpenFileName = openFileName;
            SuppressOperationComplete = true;
        }

        /// <summary>
        /// The on do work.
        /// </summary>
        /// <param name="e">
        /// The e. 
        /// </param>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                var fileName = Path.GetFileName(this.mOpenFileName);
                string srcFullPath = this.mOpenFileName;
                // The length check runs before the null check on the folder proxy, so a null proxy
                // or null Data fails here and ends in the catch block, not in the guarded branch
                // below.
                string dstFullPath = Path.Combine(FileUtilities.GetFullPath(this.mFolderProxy.Data), fileName);
                // A destination path longer than FileUtilities.MAX_FILE_PATH ends the operation as
                // failed before anything is copied or asked.
                if (dstFullPath.Length > FileUtilities.MAX_FILE_PATH)
                {
                    this.ChangeMessage(string.Format("{0}.", LanguageResources.GetString("OperationFail")));
                    this.ChangeMessage(string.Format("{0}.", LanguageResources.GetString("PathIsTooLong")));
                    this.Succeeded = false;
                    return;
                }

                if (this.mFolderProxy != null && this.mFolderProxy.Data != null)
                {
                    // dataFileFolder and dataDevice stay null when the folder has no data;
                    // subclasses check them for null before use.
                    this.dataFileFolder = this.mFolderProxy.TypedData;
                    this.dataDevice = this.dataFileFolder.GetFirstParentByType<DataDevice>();
                }

                // Succeeded is set to true before DoWork runs, so DoWork and the overrides only
                // need to clear it on failure.
                this.Succeeded = true;
                this.DoWork(srcFullPath, dstFullPath);
            }
            catch (Exception err)
            {
                EventLogger.Instance.WriteException(err);
                this.Succeeded = false;
                this.ChangeMessage(err.Message);
            }
            finally
            {
                // base.OnDoWork runs in the finally block, so it still runs after the early return
                // for a long path and after an exception.
                base.OnDoWork(e);
            }
        }

        /// <summary>
        /// The get files to overwrite.
        /// </summary>
        /// <param name="dstFullPath">
        /// The dst full path. 
        /// </param>
        /// <param name="protocolType">
        /// The protocol type. 
        /// </param>
        /// <param name="checkingRelatedFiles">
        /// The checking related files. 
        /// </param>
        /// <returns>
        /// The overwriteFilesList. 
        /// </returns>
        protected List<string> GetFilesToOverwrite(string dstFullPath, int protocolType, bool checkingRelatedFiles)
        {
            List<string> overwriteFilesList = new List<string>();

            // Without related files, only the destination file itself counts, and it is reported
            // by name only. With related files, the files manager decides which existing files
            // match the protocol type.
            if (!checkingRelatedFiles)
            {
                if (File.Exists(dstFullPath))
                {
                    overwriteFilesList.Add(Path.GetFileName(dstFullPath));
                }
            }
            else
            {
                overwriteFilesList = this.mFilesManager.GetExistFiles(dstFullPath, protocolType);
            }

            return overwriteFilesList;
        }

        /// <summary>
        /// The get file proxy.
        /// </summary>
        /// <param name="dstFullPath">
        /// The dst full path. 
        /// </param>
        /// <returns>
        /// The Studio.Data.Library.IFileProxy. 
        /// </returns>
        protected IFileProxy GetFileProxy(string dstFullPath)
        {
            IFileProxy fileProxy = null;
            // The first child whose path equals dstFullPath, ignoring case, is returned. If no
            // child matches, the result is null.
            foreach (IElement child in mFolderProxy.TypedData.Elements)
            {
                var tempFileProxy = this.mDataFacade.Proxies[child] as IFileProxy;
                if (tempFileProxy != null && tempFileProxy.Path.Equals(dstFullPath, StringComparison.InvariantCultureIgnoreCase))
                {
                    fileProxy = tempFileProxy;
                    break;
                }
            }

            return fileProxy;
        }

        /// <summary>
        /// The analyse file content.
        /// </summary>
        /// <param name="srcFullPath">
        /// The src full path. 
        /// </param>
        /// <returns>
        /// The System.Boolean. 
        /// </returns>
        protected bool AnalyseFileContent(string srcFullPath)
        {
            DataDevice dataDevice = this.mFolderProxy.Data.GetFirstParentByType<DataDevice>();

            if (dataDevice == null)
            {
                return true;
            }

            if (dataDevice.IsEProDevice)
            {
                return false;
            }

            bool result = false;
            IDriverManager driverManager = this.mDataFacade.Drivers.GetManager(
                dataDevice.ProtocolType,
                this.mFolderProxy.TypedData.FolderTypeId);

            if (driverManager == null)
            {
                return false;
            }

            var fileWrapper = driverManager.GetFileWrapper(
                srcFullPath,
                dataDevice,
                (FileFolderEnum)this.mFolderProxy.TypedData.FolderTypeId,
                true);
            if (fileWrapper == null)
            {
                return false;
            }

            if (!this.mHideSuccessInfoMessages)
            {
                this.ChangeMessage(string.Format("{0}...", LanguageResources.GetString("ValidatingFile")));
            }

            // Datamodel file format verifications
            if (this.dataDevice.ProtocolType == (int)ProtocolTypeEnum.IEC61850 &&
                this.mFolderProxy.TypedData.FolderTypeId == (int)FileFolderEnum.DATA_MODEL)
            {
                // && binds tighter than ||, so any .txt source is rejected here for data-model
                // folders, whatever the expected name. Either match returns false, which means no
                // abort and no file read.
                if (!string.IsNullOrEmpty(this.dataDevice.ExpectedDatamodelName)
                    && Regex.IsMatch(
                            Path.GetFileName(srcFullPath), this.dataDevice.ExpectedDatamodelName, RegexOptions.IgnoreCase)
                    || Path.GetExtension(srcFullPath).EndsWith(".txt", StringComparison.InvariantCultureIgnoreCase))
                {
                    return false;
                }
            }

            var file = fileWrapper as AFileTyped;
            if (file == null)
            {
                return false;
            }

            // The error list is initialised before the read and filled in the finally block, so
            // errors collected during Read are shown even if Read throws.
            AErrorListWrapper errorList = driverManager.GetErrorListWrapper(AErrorListWrapper.ErrorListSource.ErrorListFromFile);
            errorList.InitErrorList();
            bool extensionMatch = this.CheckExtention(srcFullPath);
            // The value -1 stays in place when the extension does not match or Read throws, and
            // either case is reported as an incorrect format or no access.
            int fileReadResult = -1;

            try
            {
                // Only files whose extension matches the folder filter are read.
                if (extensionMatch)
                {
                    fileReadResult = file.Read();
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                errorList.FillErrorList();

                if (fileReadResult == 0)
                {
                    // The type, model and issue must all match the device. Any mismatch aborts the
                    // add without asking the user.
                    if (!(file.IsTypeMatch(dataDevice) && file.IsModelMatch(dataDevice) && file.IsIssueMatch(dataDevice)))
                    {
                        string errMess = LanguageResources.GetString("FileIncompatibleWithDevice") + "\n"
                                         + string.Format(
                                             LanguageResources.GetString("FileAndDeviceModels"), 
                                             file.Model, 
                                             dataDevice.Model);
                        this.ChangeMessage(errMess);
                        result = true;
                    } 
                    else if (errorList.Errors.Count > 0)
                    {
                        this.ChangeMessages(errorList.Errors.ToArray());

                        string question = string.Format(
                            LanguageResources.CultureInformation,
                            "{0}.\n{1}.\n{2}",
                            LanguageResources.GetString("AnErrorOccuredDuringOperation"),
                            LanguageResources.GetString("UseShowDetailsToGetOperationDetails"),
                            LanguageResources.GetString("AreYouSureYouWantToContinue"));

                        // ask if user wants to continue without files
                        if (this.WaitForUserChoice(question, BackgroundChoiceButtons.YesNo, false) == DialogResult.Yes)
                        {
                            result = false;
                            this.ChangeMessage(string.Format("{0}: {1}.", LanguageResources.GetString("UserChoice"), LanguageResources.GetString("Yes")));
                        }
                        else
                        {
                            result = true;
                            this.ChangeMessage(string.Format("{0}: {1}.", LanguageResources.GetString("UserChoice"), LanguageResources.GetString("No")));
                        }
                    }
                }
                else 
                {
                    this.ChangeMessage(string.Format("{0}.", LanguageResources.GetString("IncorrectFileFormatOrNoAccess")));
                    result = true;
                }

                // The wrapper is disposed on every path through the finally block, including after
                // a failed read.
                IDisposable disposable = fileWrapper as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
            }

            return result;
        }

        /// <summary>
        /// The ask overwrite files.
        /// </summary>
        /// <param name="existFiles">
        /// The exist files. 
        /// </param>
        /// <returns>
        /// The System.Boolean. 
        /// </returns>
        private bool AskOverwriteFiles(List<string> existFiles)
        {
            if (this.mForceOverwrite)
            {
                string files = string.Join(Environment.NewLine, existFiles);
                this.ChangeMessage(
                    existFiles.Count == 1
                        ? LanguageResources.GetString("OverwritingFile") + ": " + files
                        : LanguageResources.GetString("OverwritingFiles") + ":" + Environment.NewLine + files);

                return true;
            }

            StringBuilder stringBuilder = new StringBuilder();
            // With a single name, existFiles[0] is used, so the list must not be empty.
            if (existFiles.Count > 1)
            {
                foreach (string fileName in existFiles)
                {
                    stringBuilder.AppendFormat("{0}\n", fileName);
                }

                stringBuilder.AppendFormat("{0}.", LanguageResources.GetString("ExistAndWillBeDelete"));
            }
            else
            {
                stringBuilder.AppendFormat("{0} {1}.", existFiles[0], LanguageResources.GetString("ExistsAndWillBeDelete"));
            }

            if (DialogResult.Yes
                == WaitForUserChoice(
                    string.Format(
                        "{0}\n{1}", 
                        stringBuilder.ToString(), 
                        LanguageResources.GetString("AreYouSureYouWantToContinue")), 
                    BackgroundChoiceButtons.YesNo, 
                    false))
            {
                this.ChangeMessage(string.Format("{0}: {1}.", LanguageResources.GetString("UserChoice"), LanguageResources.GetString("Yes")));
                return true;
            }

            this.ChangeMessage(string.Format("{0}: {1}.", LanguageResources.GetString("UserChoice"), LanguageResources.GetString("No")));
            return false;
        }

        /// <summary>
        /// The check extention.
        /// </summary>
        /// <param name="srcFullPath">
        /// The src full path. 
        /// </param>
        /// <returns>
        /// The System.Boolean. 
        /// </returns>
        private bool CheckExtention(string srcFullPath)
        {
            var extensions = this.GetFileAlternativeExtensions();
            var extension = Path.GetExtension(srcFullPath);

            if (extensions == null)
            {
                return true;
            }

            foreach (var alternativeExtension in extensions)
            {
                // GetFileAlternativeExtensions returns null when the folder has no filter, and any
                // extension is then accepted above.
                if (alternativeExtension.Equals("*.*"))
                {
                    return true;
                }

                if (alternativeExtension.EndsWith(extension, StringComparison.InvariantCultureIgnoreCase))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// The get file alternative extensions.
        /// </summary>
        /// <returns>
        /// The System.String[]. 
        /// </returns>
        private string[] GetFileAlternativeExtensions()
        {
            string[] result = null;
            if (this.mFolderProxy != null && this.mFolderProxy.TypedData != null
                && !string.IsNullOrEmpty(this.mFolderProxy.TypedData.Filter))
            {
                result = this.mFolderProxy.TypedData.Filter.Split(';');
            }

            return result;
        }
    }
}
