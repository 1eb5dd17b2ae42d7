using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Facade.StorageManager;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Logger;

namespace Studio.View.Module.Systems.Workers
{
    /// <summary>
    /// Copies the chosen files of a system, with their related files, out to a folder: all into
    /// that folder, or each under the path of its element in the system.
    /// </summary>
    public class ExportFilesWorker : BackgroundOperation
    {
        private readonly List<DataFile> mFiles;
        private readonly string mDestFolderPath;
        private readonly bool mToOneFolder;
        private readonly IFilesManager mFilesManager;

        public ExportFilesWorker(IEnumerable<DataFile> files, string destFolderPath, bool toOneFolder, IFilesManager filesManager)
        {
            mFiles = files.ToList();
            mDestFolderPath = destFolderPath;
            mToOneFolder = toOneFolder;
            mFilesManager = filesManager;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            Succeeded = false;
            int exported = 0;

            foreach (DataFile file in mFiles)
            {
                if (Canceled) return;

                string srcPath = FileUtilities.GetFullPath(file);
                string destFolder = mToOneFolder
                    ? mDestFolderPath
                    : Path.Combine(mDestFolderPath, StorageUtils.GetElementStoragePath(file.Parent, Path.DirectorySeparatorChar.ToString()).Trim(Path.DirectorySeparatorChar));
                string destPath = Path.Combine(destFolder, Path.GetFileName(srcPath));

                ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("Export"), destPath));
                try
                {
                    Directory.CreateDirectory(destFolder);
                    System.IO.File.Copy(srcPath, destPath, true);
                    mFilesManager.CopyRelatedFiles(srcPath, destPath, file.ProtocolType, true, false);
                    exported++;
                }
                catch (IOException ex)
                {
                    EventLogger.Instance.WriteException(ex);
                    ChangeMessage(ex.Message);
                }

                ReportProgress(exported * 100 / mFiles.Count);
            }

            Succeeded = exported == mFiles.Count;
            if (!Succeeded)
            {
                ChangeMessage(string.Format("{0}.", LanguageResources.GetString("OperationFail")));
            }
        }
    }
}
