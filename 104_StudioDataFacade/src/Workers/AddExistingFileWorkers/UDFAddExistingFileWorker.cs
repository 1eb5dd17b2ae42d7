namespace Studio.Data.Facade.Workers.AddExistingFileWorkers
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Windows.Forms;

    using Studio.Data.Facade.FilesManagement;
    using Studio.Data.Library;
    using Studio.Data.Model.Configuration;
    using Studio.Logger;

    /// <summary>
    /// The udf add existing file worker.
    /// </summary>
    public class UDFAddExistingFileWorker : AbstractAddExistingFileWorker
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="UDFAddExistingFileWorker"/> class.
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
        public UDFAddExistingFileWorker(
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
            // This copies only the selected file, with no related files, and throws if the
            // destination exists.
            File.Copy(this.mOpenFileName, dstFullPath);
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
                File.SetAttributes(dstFullPath, FileAttributes.Normal);
                File.Delete(dstFullPath);
                // No related files are deleted or copied for this worker, unlike the default
                // worker.
                File.Copy(this.mOpenFileName, dstFullPath, true);
                this.mDataFacade.ValidateElementProxy(fileProxy);

                return true;
            }
            catch (Exception err)
            {
                EventLogger.Instance.WriteException(err);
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
            var dataFolder = this.mFolderProxy.Data as DataFileFolder;
            // The worker aborts only when the content check fails and the folder is not a user
            // data folder, so user data folders accept files that fail validation.
            return this.AnalyseFileContent(fileFullPath) && (dataFolder == null || !dataFolder.IsUserDataFolder);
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
            return this.GetFilesToOverwrite(dstFullPath, protocolType, false);
        }
    }
}
