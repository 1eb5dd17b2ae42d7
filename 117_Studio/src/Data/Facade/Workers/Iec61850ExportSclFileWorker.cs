/*
 * Converts an MCL configuration file, reached through a file proxy, into an SCL file at the path
 * given to the constructor, as a background operation with an error list. OnDoWork resolves the
 * owning device from the proxy's folder and port and confirms the source file exists. It then
 * loads an AIec61850MclFile wrapper from the driver manager for the device's protocol and folder
 * type, and exports it. The status it gets is kept in mErrorCode, which OnRunWorkerCompleted then
 * turns into a status error id or a localized message. A failed or canceled run also deletes the
 * target file.
 */
using System;
using System.ComponentModel;
using System.IO;
using Studio.Data.Driver;
using Studio.Data.Driver.Iec61850;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using Melrovex.Globalization;

namespace Studio.Data.Facade.Workers
{
    public class Iec61850ExportSclFileWorker : BackgroundOperationWithErrorList
    {
        private IFileProxy mFileProxy;
        private string mSclFilePath;
        /// <summary>
        /// Set by the export call or to FILE_NOT_FOUND before it; if an early return or an
        /// exception skips both, it stays at the enum's default and completion adds no extra
        /// feedback.
        /// </summary>
        private AIec61850MclFile.ExportSclFileStatusCodeEnum mErrorCode;

        /// <summary>
        /// Field rather than local so the finally block can always dispose it.
        /// </summary>
        private AIec61850MclFile mFile;

        public Iec61850ExportSclFileWorker(IDataFacade dataFacade, IFileProxy fileProxy, string sclFilePath) : base(dataFacade)
        {
            mFileProxy = fileProxy;
            mSclFilePath = sclFilePath;
            // The error list is attached to the source file proxy under the IEC61850_5 source.
            base.InitErrorListWrapper(fileProxy, AErrorListWrapper.ErrorListSource.IEC61850_5);
        }

        #region override BackgroundOperation  function


        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            // Device lookup: proxy data, then its DataFileFolder parent, then that folder's
            // DataDevicePort parent, then the first DataDevice above it; a break anywhere ends the
            // work silently, with no message or status set here.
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

            // Checked before any driver is loaded; this return skips the delete step, so nothing
            // at the target path is removed for a missing source.
            if (!System.IO.File.Exists(mFileProxy.Path))
            {
                string sMessage = string.Format("{0}: {1}", LanguageResources.GetString("FileNotExistOnDisk"), mFileProxy.Path);
                mErrorCode = AIec61850MclFile.ExportSclFileStatusCodeEnum.FILE_NOT_FOUND;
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
                // Requests the XML_MCL wrapper kind for the file and casts it to AIec61850MclFile;
                // the protocol type is set from the device before exporting.
                mFile = manager.GetFileWrapper(mFileProxy.Path, dataDevice, FileFolderEnum.XML_MCL, true) as AIec61850MclFile;
                mFile.ProtocolType = dataDevice.ProtocolType;
                mErrorCode = mFile.ExportSclFile(mSclFilePath);
                // Success means exactly NO_ERROR; every other status is mapped to feedback in
                // OnRunWorkerCompleted.
                base.Succeeded = (mErrorCode == AIec61850MclFile.ExportSclFileStatusCodeEnum.NO_ERROR);
            }
            catch (IOException)
            {
                // An IO failure gives a generic message and leaves mErrorCode unchanged, so no
                // second message follows on completion.
                base.ChangeMessage(LanguageResources.GetString("IOError"));
                base.Succeeded = false;
            }
            catch (Exception exception)
            {
                // Any other exception is logged to the event log only.
                EventLogger.Instance.WriteException(exception);
                base.Succeeded = false;
            }
            finally
            {
                if (mFile != null)
                {
                    mFile.Dispose();
                    // Nulled after disposal so no later code touches a disposed wrapper.
                    mFile = null;
                }
            }

            // On failure or cancel the target path is cleared so an incomplete SCL file is not
            // left behind; errors while deleting are ignored so the original result stands.
            if (!base.Succeeded || base.Canceled)
            {
                try
                {
                    if (System.IO.File.Exists(mSclFilePath))
                        System.IO.File.Delete(mSclFilePath);
                }
                catch { }
            }
        }

        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            try
            {
                string errorMessage = string.Empty;
                // FILE_NOT_FOUND and UNABLE_TO_READ_FILE only set a status error id, the four
                // transformation codes replace the message text, and NO_ERROR or any unlisted
                // value changes nothing.
                switch (mErrorCode)
                {
                    case AIec61850MclFile.ExportSclFileStatusCodeEnum.FILE_NOT_FOUND:
                        base.StatusErrorId = "OperationFail";
                        break;
                    case AIec61850MclFile.ExportSclFileStatusCodeEnum.UNABLE_TO_READ_FILE:
                        base.StatusErrorId = "CannotReadFile";
                        break;
                    case AIec61850MclFile.ExportSclFileStatusCodeEnum.ICD_NOT_FOUND:
                        // Two sentences, "A. B.": no matching ICD template, then the advice to
                        // fetch the device's data model with the data model manager.
                        errorMessage = string.Format(LanguageResources.CultureInformation, "{0}. {1}.", 
                            LanguageResources.GetString("NoMatchingICDTemplateCanBeFound"),
                            LanguageResources.GetString("UseTheDataModelManagerToObtainTheLatestDataModelForTheDeviceFromTheInternet"));
                        base.ChangeMessage(errorMessage);
                        break;
                    case AIec61850MclFile.ExportSclFileStatusCodeEnum.ICD_PATH_NOT_FOUND:
                        errorMessage = string.Format(LanguageResources.CultureInformation, "{0}.", LanguageResources.GetString("PreparingFileToSclTransformationFailed")); 
                        base.ChangeMessage(errorMessage);
                        break;
                    case AIec61850MclFile.ExportSclFileStatusCodeEnum.TransformationFailed:
                        errorMessage = string.Format(LanguageResources.CultureInformation, "{0}.", LanguageResources.GetString("SclFileTransformationFailed")); 
                        base.ChangeMessage(errorMessage);
                        break;
                    case AIec61850MclFile.ExportSclFileStatusCodeEnum.XslFailed:
                        // Three resources as "A B. C.", with the product name placed right after
                        // the unsupported-config text.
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
                // In finally so base completion always runs, even if a resource lookup throws.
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
                // No extra cancel handling; the Canceled check in OnDoWork already deletes the
                // output.
                base.OnRunWorkerCanceled();
            }
        }

        #endregion
    }
}
