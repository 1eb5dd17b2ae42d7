/*
 * Background worker tied to a device connection for extracting an IEC 61850 configuration bank
 * from a device folder. Static helpers map operation results to localized messages and map folder
 * types to their IEC 61850 file folders. The typed file field is shared with the cancel handler,
 * which under lock(this) detaches progress reporting and tells the file to abort, then lets the
 * base handle cancellation only if the connection was opened.
 */
using System;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Melrovex.Globalization;

namespace Studio.Data.Facade.Workers
{
    public class Iec61850ExtractBankWorker : AbstractConnectionRelatedWorker
    {
        private IFileFolderProxy mFileFolderProxy;
        private AFileTyped mFile;
        private bool mFromActiveBank;
        private string fileName = string.Empty;
        /// <summary>
        /// Decides whether OnRunWorkerCanceled calls the base cancel handler.
        /// </summary>
        private bool isConnectionProxyOpened;

        /// <summary>
        /// Registers the error list wrapper with IEC 61850 as its source, whereas the send worker
        /// uses the data facade as source.
        /// </summary>
        public Iec61850ExtractBankWorker(IDataFacade dataFacade, IFileFolderProxy fileFolderProxy, bool fromActiveBank) : base(dataFacade)
        {
            mFileFolderProxy = fileFolderProxy;
            mFromActiveBank = fromActiveBank;
            InitErrorListWrapper(fileFolderProxy, AErrorListWrapper.ErrorListSource.Iec61850);
        }

        public Iec61850ExtractBankWorker(String filename, IDataFacade dataFacade, IFileFolderProxy fileFolderProxy, bool fromActiveBank) 
            : this(dataFacade, fileFolderProxy, fromActiveBank)
        {
        }

        /// <summary>
        /// Maps the merging-unit bank and digital folders to the MCL61850 label and the
        /// separate-unit SCL folders to CID61850; any other folder yields an empty string.
        /// </summary>
        private static string GetFileTypeName(FileFolderEnum folder)
        {
            string folderName = string.Empty;
            if (folder == FileFolderEnum.MergingUnitPrimaryBankSCLFolder ||
                folder == FileFolderEnum.MergingUnitDigitalFolder)
            {
                folderName = LanguageResources.GetString("MCL61850");
            }
            else if (folder == FileFolderEnum.SeparateUnitPrimarySCLFolder ||
                     folder == FileFolderEnum.SeparateUnitSecondarySCLFolder)
            {
                folderName = LanguageResources.GetString("CID61850");
            }
            return folderName;
        }

        void AuthorizationCancelled()
        {
            Cancel();
        }

        /// <summary>
        /// Every result gets a localized sentence ending in a period, except DeviceNotIEC61850,
        /// which returns the resource text alone. DeviceNotResponding also suggests raising the
        /// response time, and unknown values fall back to the general-failure text.
        /// </summary>
        public static string GetIEC61850EndOperationMessage(IEC61850OperationResult result)
        {
            switch (result)
            {
                case IEC61850OperationResult.InitializeConnectionFailed:
                    return String.Format("{0}.", LanguageResources.GetString("CommunicationInitializationFailed"));
                case IEC61850OperationResult.OpeningConnectionFailed:
                    return String.Format("{0}.", LanguageResources.GetString("OpeningConnectionFailed"));
                case IEC61850OperationResult.DeviceNotReady:
                    return String.Format("{0}.", LanguageResources.GetString("DeviceIsNotReady"));
                case IEC61850OperationResult.DeviceNotIEC61850:
                    return LanguageResources.GetString("DeviceMyNotBeIEC61850");
                case IEC61850OperationResult.DeviceNotResponding:
                    return String.Format("{0}. {1}.", LanguageResources.GetString("DeviceIsNotResponding"),
                        LanguageResources.GetString("PleaseConsiderIncreasingResponseTimeTransactionValue"));
                case IEC61850OperationResult.GeneralFailure:
                    return String.Format("{0}.", LanguageResources.GetString("DeviceReturnedGeneralFailure"));
                case IEC61850OperationResult.Success:
                    return String.Format("{0}.", LanguageResources.GetString("OperationSuccess"));
                case IEC61850OperationResult.SwitchingBanksFailed:
                    return String.Format("{0}.", LanguageResources.GetString("SwitchingBanksWasNotPossible"));
                case IEC61850OperationResult.UploadFailed:
                    return String.Format("{0}.", LanguageResources.GetString("UploadFailed"));
                case IEC61850OperationResult.FailedCreatingCidFile:
                    return String.Format("{0}.", LanguageResources.GetString("CannotCreateCidFile"));
                case IEC61850OperationResult.FailedCreatingBinaryFile:
                    return String.Format("{0}.", LanguageResources.GetString("CannotCreateBinaryFile"));
                case IEC61850OperationResult.Failed:
                    return String.Format("{0}.", LanguageResources.GetString("OperationFail"));
                default:
                    return String.Format("{0}.", LanguageResources.GetString("DeviceReturnedGeneralFailure"));
            }
        }

        /// <summary>
        /// Detaching and aborting the file runs under lock(this); the base cancel handler runs only
        /// when isConnectionProxyOpened is set, and runs even if the abort throws.
        /// </summary>
        protected override void OnRunWorkerCanceled()
        {
            try
            {
                lock (this)
                {
                    if (mFile != null)
                    {
                        mFile.ProgressChanged -= OnFileProgressChanged;
                        mFile.ActionCanceled(this, System.EventArgs.Empty);
                    }
                }
            }
            finally
            {
                if (isConnectionProxyOpened)
                {
                    base.OnRunWorkerCanceled();
                }
            }
        }

        /// <summary>
        /// For IEC 61850, the secondary separate-unit SCL folder maps to the primary one and every
        /// other folder maps to the merging-unit primary bank folder; other protocols keep their
        /// folder type. For example, Iec61850 with MergingUnitDigitalFolder returns
        /// MergingUnitPrimaryBankSCLFolder.
        /// </summary>
        public static FileFolderEnum GetIEC61850FileFolderType(ProtocolTypeEnum protocolType, FileFolderEnum folderType)
        {
            if (protocolType == ProtocolTypeEnum.Iec61850)
            {
                return (folderType == FileFolderEnum.SeparateUnitSecondarySCLFolder) ? FileFolderEnum.SeparateUnitPrimarySCLFolder : FileFolderEnum.MergingUnitPrimaryBankSCLFolder;
            }
            return folderType;
        }

        /// <summary>
        /// ProgressCurrent times 100 divided by ProgressMax, truncated, so 3 of 7 reports 42;
        /// updates are ignored once the worker is no longer busy.
        /// </summary>
        private void OnFileProgressChanged(object sender, AProgressMonitorEventArgs arg)
        {
            if (this.IsBusy)
            {
                ReportProgress(arg.ProgressCurrent * 100 / arg.ProgressMax);
            }
        }
    }
}
