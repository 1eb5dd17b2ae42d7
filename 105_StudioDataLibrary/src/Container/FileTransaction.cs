using System;
using System.IO;

namespace Studio.Data.Library.Container
{
    /// <summary>
    /// Guards the deletion of a device folder: the folder is copied aside when the transaction starts,
    /// a rollback puts the copy back in place of whatever the failed deletion left, and the end drops the copy.
    /// </summary>
    public class FileTransaction
    {
        private readonly string mPath;
        private string mBackupPath;

        public FileTransactionStateEnum State { get; private set; }

        public FileTransaction(string path)
        {
            mPath = path;
            State = FileTransactionStateEnum.Inited;
        }

        public void StartTransaction()
        {
            mBackupPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            CopyFolder(mPath, mBackupPath);
            State = FileTransactionStateEnum.Started;
        }

        public void RollbackTransaction()
        {
            if (State != FileTransactionStateEnum.Started)
                return;

            if (Directory.Exists(mPath))
                Directory.Delete(mPath, true);
            Directory.Move(mBackupPath, mPath);
            State = FileTransactionStateEnum.Rollbacked;
        }

        public void EndTransaction()
        {
            if (mBackupPath != null && Directory.Exists(mBackupPath))
                Directory.Delete(mBackupPath, true);
            State = FileTransactionStateEnum.Ended;
        }

        private static void CopyFolder(string source, string destination)
        {
            Directory.CreateDirectory(destination);
            foreach (string file in Directory.GetFiles(source))
                System.IO.File.Copy(file, Path.Combine(destination, Path.GetFileName(file)));
            foreach (string folder in Directory.GetDirectories(source))
                CopyFolder(folder, Path.Combine(destination, Path.GetFileName(folder)));
        }
    }
}
