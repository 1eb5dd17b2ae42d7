namespace Studio.Data.Facade.Workers.AddExistingFileWorkers
{
    using System.Collections.Generic;
    using System.IO;
    using System.Windows.Forms;

    using Melrovex.Globalization;

    using Studio.Data.Library;
    using Studio.Data.Model.Configuration;

    public abstract partial class AbstractAddExistingFileWorker
    {
        /// <summary>
        /// Adds the file to the folder: a file the folder cannot take stops the operation; files
        /// already there are overwritten once the user agrees (or when forced); otherwise the
        /// file is copied and reported as a new DataFile element.
        /// </summary>
        private void DoWork(string srcFullPath, string dstFullPath)
        {
            if (this.CheckAbortingOperationConditions(srcFullPath))
            {
                this.ChangeMessage(string.Format("{0}.", LanguageResources.GetString(AreLanguageTerms.OperationFail)));
                this.Succeeded = false;
                return;
            }

            List<string> filesToOverwrite = this.GetFilesToOverwrite(dstFullPath, this.mFolderProxy.TypedData.ProtocolType);
            if (filesToOverwrite != null && filesToOverwrite.Count > 0)
            {
                if (!this.mForceOverwrite && this.WaitForUserChoice(
                        string.Format("{0}: {1}", string.Join(", ", filesToOverwrite.ToArray()), LanguageResources.GetString("DoYouWantToOverwriteIt")),
                        BackgroundChoiceButtons.YesNo,
                        false) != DialogResult.Yes)
                {
                    this.Cancel();
                    return;
                }

                IFileProxy fileProxy = this.GetFileProxy(dstFullPath);
                this.Succeeded = this.OverwriteExistingFiles(dstFullPath, fileProxy);
                if (this.Succeeded && fileProxy != null)
                {
                    this.mResultElements.Add(fileProxy.Data);
                }
                return;
            }

            this.AddExistingFile(srcFullPath, dstFullPath);
            if (!this.Succeeded || this.Canceled)
            {
                return;
            }

            this.mResultElements.Add(new DataFile(-1, Path.GetFileName(dstFullPath), this.mFolderProxy.Data));
            if (!this.mHideSuccessInfoMessages)
            {
                this.ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("AddExistingFile"), Path.GetFileName(dstFullPath)));
            }
        }
    }
}
