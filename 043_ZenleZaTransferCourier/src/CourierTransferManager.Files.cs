using System;
using System.IO;
using Studio.Data.Driver.Courier;
using Studio.Data.Driver.File;
using ZenleZa.Transfer.Common;

namespace ZenleZa.TransferCourier
{
    /// <summary>
    /// CID and MCL transfers: a file is sent to the inactive bank of the device, and read from its
    /// active or inactive bank.
    /// </summary>
    public partial class CourierTransferManager
    {
        private bool SendCid(int tryCount, string pathToFile)
        {
            return SendBinaryFile(new ACourierBinaryCidFile(), tryCount, pathToFile);
        }

        private bool SendMcl(int tryCount, string pathToFile)
        {
            return SendBinaryFile(new ACourierBinaryMclFile(), tryCount, pathToFile);
        }

        private bool ExtractCid(bool activeBank, string pathToFile)
        {
            return ExtractBinaryFile(new ACourierBinaryCidFile(), activeBank, pathToFile);
        }

        private bool ExtractMcl(bool activeBank, string pathToFile)
        {
            return ExtractBinaryFile(new ACourierBinaryMclFile(), activeBank, pathToFile);
        }

        /// <summary>
        /// The upload is tried up to tryCount times (at least once) until the device takes it.
        /// </summary>
        private bool SendBinaryFile(ACourierBinaryMclFile file, int tryCount, string pathToFile)
        {
            pathToFile = Path.GetFullPath(pathToFile);
            int ret = -1;
            using (file)
            {
                file.FileName = Path.GetFileName(pathToFile);
                file.FilePath = Path.GetDirectoryName(pathToFile);
                file.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);
                for (int i = 0; i < Math.Max(tryCount, 1) && ret != ErrorCode.NoError; i++)
                    ret = file.Upload();
                file.ProgressChanged -= new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);
            }
            return ret == ErrorCode.NoError;
        }

        private bool ExtractBinaryFile(ACourierBinaryMclFile file, bool activeBank, string pathToFile)
        {
            // Create location to download file
            CreateUniqueFileName(ref pathToFile);
            pathToFile = Path.GetFullPath(pathToFile);
            int ret = -1;
            using (file)
            {
                file.FileName = Path.GetFileName(pathToFile);
                file.FilePath = Path.GetDirectoryName(pathToFile);
                file.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);
                ret = activeBank ? file.Download() : file.DownloadInactive();
                file.ProgressChanged -= new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);
            }
            if (ret != ErrorCode.NoError)
            {
                Logger.Error(string.Format("Extraction of '{0}' failed ({1}).", Path.GetFileName(pathToFile), ret), true, false);
                // Remove file if it is not completely downloaded
                if (File.Exists(pathToFile))
                    File.Delete(pathToFile);
            }
            return ret == ErrorCode.NoError;
        }
    }
}
