/*
 * Exports an edition 2 CID configuration file, reached through a file proxy, to an SCL file at a
 * path the caller gives, as a background operation. OnDoWork climbs from the proxy's data through
 * its file folder and device port to the owning device. It then checks that the source file is on
 * disk, gets a file wrapper from the driver manager matched to that device, runs the export and
 * stores the returned status in a field. OnRunWorkerCompleted reads that field afterwards to set a
 * status error id or a localized message, so it relies on OnDoWork having run first.
 */
using System;
using System.ComponentModel;
using System.IO;
using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.Data.Driver.Iec61850;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Logger;

namespace Studio.Data.Facade.Workers
{
    public class Iec61850ExportSclEd2FileWorker : AbstractConnectionRelatedWorker
    {
        private IFileProxy mFileProxy;
        private string mSclEd2FilePath;
        /// <summary>
        /// Status from ExportSclFile, or FILE_NOT_FOUND set before the export; it is the only link
        /// from OnDoWork to OnRunWorkerCompleted, and it keeps the enum's default if an early
        /// return or an exception skips the export.
        /// </summary>
        private AIec61850CidFile.ExportSclFileStatusCodeEnum mErrorCode;

        /// <summary>
        /// Kept as a field so the finally block can dispose it whichever way the try is left.
        /// </summary>
        private AIec61850CidFile mFile;

        public Iec61850ExportSclEd2FileWorker(IDataFacade dataFacade, IFileProxy fileProxy, string sclFilePath) : base(dataFacade)
        {
            mFileProxy = fileProxy;
            mSclEd2FilePath = sclFilePath;
            // Binds the worker's error list to the same file proxy under the IEC61850_5 source.
            base.InitErrorListWrapper(fileProxy, AErrorListWrapper.ErrorListSource.IEC61850_5);
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            // The proxy's data must sit in a DataFileFolder whose parent is a DataDevicePort with
            // a DataDevice ancestor; if any link is missing, the method returns without setting
            // Succeeded, the message or mErrorCode here.
            var dataFileFolder = mFileProxy.Data.Parent as DataFileFolder;

            // check for the device    
            if (dataFileFolder == null)
            {
                return;
            }

            var dataDevicePort = dataFileFolder.Parent as DataDevicePort;
            if (dataDevicePort == null)
            {
                return;
            }

            DataDevice dataDevice = dataDevicePort.GetFirstParentByType<DataDevice>();

            if (dataDevice == null)
                return;

            // A missing source file records FILE_NOT_FOUND, so completion reports OperationFail;
            // this return comes before the delete step, so an existing file at the target path is
            // left alone.
            if (!System.IO.File.Exists(mFileProxy.Path))
            {
                string sMessage = string.Format("{0}: {1}", LanguageResources.GetString("FileNotExistOnDisk"), mFileProxy.Path);
                mErrorCode = AIec61850CidFile.ExportSclFileStatusCodeEnum.FILE_NOT_FOUND;
                base.Succeeded = false;
                base.ChangeMessage(sMessage);
                return;
            }


            // extract
            try
            {
                base.ChangeMessage(string.Format("{0}...", LanguageResources.GetString("ExportingSclFile")));
                // get the configurator driver for the file
                IDriverManager manager = base.DataFacade.Drivers.GetManager(dataDevice.ProtocolType, dataFileFolder.FolderTypeId);
                // Asks for the ED2_CID wrapper kind and casts it to AIec61850CidFile; the device's
                // protocol type is copied onto it before the export runs.
                mFile = manager.GetFileWrapper(mFileProxy.Path, dataDevice, FileFolderEnum.ED2_CID, true) as AIec61850CidFile;
                mFile.ProtocolType = dataDevice.ProtocolType;
                mErrorCode = mFile.ExportSclFile(mSclEd2FilePath);
                // Only NO_ERROR counts as success; any other status leaves Succeeded false and is
                // turned into feedback on completion.
                base.Succeeded = (mErrorCode == AIec61850CidFile.ExportSclFileStatusCodeEnum.NO_ERROR);
            }
            catch (IOException)
            {
                // IO failures show a generic message; mErrorCode is not updated here, so
                // completion adds nothing more for this case.
                base.ChangeMessage(LanguageResources.GetString("IOError"));
                base.Succeeded = false;
            }
            catch (Exception exception)
            {
                // Other exceptions are only logged, and the message is not changed.
                EventLogger.Instance.WriteException(exception);
                base.Succeeded = false;
            }
            finally
            {
                if (mFile != null)
                {
                    mFile.Dispose();
                    // Cleared so the disposed wrapper cannot be used again.
                    mFile = null;
                }
            }

            // A failed or canceled export removes whatever was written at the target path; a
            // failed delete is swallowed so it cannot replace the export's outcome.
            if (!base.Succeeded || base.Canceled)
            {
                try
                {
                    if (System.IO.File.Exists(mSclEd2FilePath))
                        System.IO.File.Delete(mSclEd2FilePath);
                }
                catch { }
            }
        }

        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            try
            {
                string errorMessage = string.Empty;
                // FILE_NOT_FOUND sets a status error id, the other listed codes replace the
                // message, and NO_ERROR or any unlisted code leaves both unchanged.
                switch (mErrorCode)
                {
                    case AIec61850CidFile.ExportSclFileStatusCodeEnum.FILE_NOT_FOUND:
                        base.StatusErrorId = "OperationFail";
                        break;
                    case AIec61850CidFile.ExportSclFileStatusCodeEnum.ICD_PATH_NOT_FOUND:
                        errorMessage = string.Format(LanguageResources.CultureInformation, "{0}.", LanguageResources.GetString("PreparingFileToSclTransformationFailed"));
                        base.ChangeMessage(errorMessage);
                        break;
                    case AIec61850CidFile.ExportSclFileStatusCodeEnum.TransformationFailed:
                        errorMessage = string.Format(LanguageResources.CultureInformation, "{0}.", LanguageResources.GetString("SclFileTransformationFailed"));
                        base.ChangeMessage(errorMessage);
                        break;
                    case AIec61850CidFile.ExportSclFileStatusCodeEnum.XslFailed:
                        // Joins three resources as "A B. C.": the unsupported-config text, then
                        // the product name, then the advice text.
                        errorMessage = string.Format(LanguageResources.CultureInformation, "{0} {1}. {2}.",
                            LanguageResources.GetString("CurrentValueSclTransformationConfigIsNotSupported"),
                            LanguageResources.GetString("ProductName"),
                            LanguageResources.GetString("PleaseChangeSclTransformationConfigInIedConfiguratorOptions"));
                        base.ChangeMessage(errorMessage);
                        break;
                }
            }
            catch (Exception exception)
            {
                EventLogger.Instance.WriteException(exception);
            }
            finally
            {
                // Runs in finally so base completion still happens if building a message throws.
                base.OnRunWorkerCompleted(e);
            }
        }

        protected override void OnRunWorkerCanceled()
        {
            try
            {

            }
            finally
            {
                // Nothing is done here on cancel; removing the output is handled in OnDoWork
                // through its Canceled check.
                base.OnRunWorkerCanceled();
            }
        }
    }
}
