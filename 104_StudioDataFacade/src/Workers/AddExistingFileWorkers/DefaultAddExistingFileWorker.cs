namespace Studio.Data.Facade.Workers.AddExistingFileWorkers
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Text.RegularExpressions;
    using System.Windows.Forms;

    using Melrovex.Globalization;

    using Studio.Data.Facade.FilesManagement;
    using Studio.Data.Library;
    using Studio.Data.Model;
    using Studio.Data.Model.Configuration;
    using Studio.Logger;

    /// <summary>
    /// The default add existing file worker.
    /// </summary>
    public class DefaultAddExistingFileWorker : AbstractAddExistingFileWorker
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DefaultAddExistingFileWorker"/> class.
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
        public DefaultAddExistingFileWorker(
            IDataFacade dataFacade, 
            IFilesManager filesManager, 
            IFileFolderProxy folderProxy, 
            string openFileName)
            : base(dataFacade, filesManager, folderProxy, openFileName)
        {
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
        protected override void AddExistingFile(string srcFullPath, string dstFullPath)
        {
            // IED.IID file shall be deleted, if user imports an IED.SCD file and an *.IID file exists in the datamodels folder.
            if (this.dataDevice != null && this.dataDevice.ProtocolType == (int)ProtocolTypeEnum.IEC61850
                && !string.IsNullOrEmpty(dataDevice.ExpectedDatamodelName) && this.dataFileFolder != null
                && this.dataFileFolder.FolderTypeId == (int)FileFolderEnum.DATA_MODEL && Regex.IsMatch(
                    Path.GetFileName(srcFullPath), this.dataDevice.ExpectedDatamodelName, RegexOptions.IgnoreCase))
            {
                DataFile[] dataFiles = this.dataFileFolder.GetAllChildrenByType<DataFile>();
                DataFile dataFile = null;
                foreach (DataFile file in dataFiles)
                {
                    // Only the first IID_File_A file found is removed.
                    if (file.DataFileType == Model.DataFileType.IID_File_A)
                    {
                        dataFile = file;
                        break;
                    }
                }

                if (dataFile != null)
                {
                    if (this.WaitForUserChoice(
                        string.Format("{0}: {1}", dataFile.Name, LanguageResources.GetString("AreYouSureYouWantToDelete")),
                        BackgroundChoiceButtons.YesNo,
                        false) == DialogResult.Yes)
                    {
                        try
                        {
                            // The full path is read before the element is deleted from the
                            // container, while the element is still attached.
                            string dataFileFullPath = FileUtilities.GetFullPath(dataFile);
                            this.mDataFacade.MainContainer.Delete(dataFile, true);
                            File.Delete(dataFileFullPath);
                        }
                        catch (Exception err)
                        {
                            EventLogger.Instance.WriteException(err);
                            this.Status = BackgroundOperationStatus.Error;
                            this.Succeeded = false;
                            return;
                        }
                    }
                    else
                    {
                        // Declining the delete cancels the whole add, so no file is copied.
                        this.Cancel();
                        return;
                    }
                }
            }
            
            // File.Copy without overwrite throws if the destination exists, so existing files must
            // already be handled before this call.
            File.Copy(this.mOpenFileName, dstFullPath);
            this.mFilesManager.CopyRelatedFiles(
                this.mOpenFileName, dstFullPath, this.mFolderProxy.TypedData.ProtocolType, true, true);
        }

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
        protected override bool OverwriteExistingFiles(string dstFullPath, IFileProxy fileProxy)
        {
            try
            {
                // Clearing the read-only attribute lets File.Delete succeed on a protected file.
                File.SetAttributes(dstFullPath, FileAttributes.Normal);
                File.Delete(dstFullPath);
                // Related files of the old destination are removed before the new set is copied,
                // so stale companions do not remain.
                this.mFilesManager.DeleteRelatedFiles(dstFullPath, this.mFolderProxy.TypedData.ProtocolType);
                File.Copy(this.mOpenFileName, dstFullPath, true);
                this.mFilesManager.CopyRelatedFiles(
                    this.mOpenFileName, dstFullPath, this.mFolderProxy.TypedData.ProtocolType, true, true);
                // The proxy is revalidated so the project reflects the replaced file.
                this.mDataFacade.ValidateElementProxy(fileProxy);

                return true;
            }
            catch (Exception err)
            {
                EventLogger.Instance.WriteException(err);
                // The exception is logged and then rethrown, so the caller still sees the failure.
                throw;
            }
        }

        /// <summary>
        /// The check aborting operation conditions.
        /// </summary>
        /// <param name="fileFullPath">
        /// The file full path. 
        /// </param>
        /// <returns>
        /// The System.Boolean. 
        /// </returns>
        protected override bool CheckAbortingOperationConditions(string fileFullPath)
        {
            // The default worker aborts only on content analysis.
            return this.AnalyseFileContent(fileFullPath);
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
        /// <returns>
        /// The System.Collections.Generic.List`1[T -&gt; System.String]. 
        /// </returns>
        protected override List<string> GetFilesToOverwrite(string dstFullPath, int protocolType)
        {
            return this.GetFilesToOverwrite(dstFullPath, protocolType, true);
        }
    }
}
