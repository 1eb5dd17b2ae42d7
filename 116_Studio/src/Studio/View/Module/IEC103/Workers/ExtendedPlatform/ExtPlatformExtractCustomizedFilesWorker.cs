/*
 * Downloads a list of files from a device over an extended-platform connection into local paths
 * and collects one result entry per received file. ExtractCustomizedFiles applies the shared
 * guards: a non-empty list, an extended-platform connection, a free communication lock and a
 * passing connection test. It then registers the progress callback and receives each file in turn,
 * stopping on cancel. Entries from this worker are always marked as not being a data model. A
 * failed file is counted as a warning, and the final status is computed from the success and
 * failure flags.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Studio.Data.Driver.Iec103.ExtendedPlatform;
using Studio.Data.Facade;
using Studio.Data.Facade.Workers.ExtendedPlatform;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Melrovex.Globalization;
using Studio.Logger;

namespace Studio.View.Module.IEC103.Workers.ExtendedPlatform
{
    public class ExtPlatformExtractCustomizedFilesWorker : AbstractExtPlatformExtractWorker
    {
        /// <summary>
        /// Created once in the constructor and cleared at the start of every run, so it holds only
        /// the files received by the most recent run.
        /// </summary>
        private List<ExtPlatformReceivedFileSpec> resultList;
        public List<ExtPlatformReceivedFileSpec> ResultList { get { return resultList; } }

        public ExtPlatformExtractCustomizedFilesWorker(IConnectionProxy conn, IDataFacade facade, List<RemoteLocalPath> filesToExtract) : base(conn, facade, filesToExtract)
        {
            resultList = new List<ExtPlatformReceivedFileSpec>();
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            base.Status = ExtractCustomizedFiles();
        }

        private BackgroundOperationStatus ExtractCustomizedFiles()
        {
            // A null or empty extract list fails immediately, without posting a message.
            if (mFilesToExtract == null || mFilesToExtract.Count <= 0)
            {
                return BackgroundOperationStatus.Error;
            }

            if (!ConnectionProxy.IsExtPlatformConnection)
            {
                base.ChangeMessage(LanguageResources.GetString("FunctionalityAvailableForPx30ExtendedPlatformConnectionsOnly"));
                return BackgroundOperationStatus.Error;
            }

            if (CheckCommunicationLock())
            {
                base.ChangeMessage(LanguageResources.GetString("OnlyOneOnlineOppAtTime"));
                return BackgroundOperationStatus.Error;
            }

            bool operationSuccess = false;
            bool operationFail = false;

            // Cleared before the guards that follow, so a run that passes the empty-list check but
            // fails later leaves ResultList empty.
            resultList.Clear();
            Iec103ExtPlatform.ClearMsgList();

            try
            {
                if (!TestConnection())
                {
                    base.LogExtPlatformMessages(true);
                    base.LogTestConnection(ConnectionProxy, false);
                    StatusErrorId = "ConnectionFail";
                    return BackgroundOperationStatus.Error;
                }

                Iec103ExtPlatform.RegisterProgressCallback(progressCallback);

                // The connection's cancel flag is reset before the worker's own Canceled flag is
                // checked.
                ConnectionProxy.ResetCancel();

                if (Canceled)
                {
                    return BackgroundOperationStatus.Error;
                }

                base.ChangeMessage(LanguageResources.GetString("ExtractingFiles"));
                foreach (RemoteLocalPath extr in mFilesToExtract)
                {
                    // A cancel between files returns Error; files already received stay in
                    // resultList.
                    if (Canceled)
                    {
                        return BackgroundOperationStatus.Error;
                    }

                    // The list is cleared per file, so the messages logged for a failure come only
                    // from this file's ReceiveFile call.
                    Iec103ExtPlatform.ClearMsgList();

                    base.ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("ExtractingFile"), extr.localPath));

                    try
                    {
                        int result = ConnectionProxy.ExtPlatformConnProxyCommonTasks.ReceiveFile(extr.remotePath, extr.localPath);
                        // A negative driver result signals failure and is turned into a localized
                        // message; other values count as received.
                        if (result < 0)
                        {
                            operationFail = true;

                            base.LogExtPlatformMessages(true);
                            base.ChangeMessage(Studio.Data.Facade.Toolbox.GetExtPlatformLocalizedMessage(result));
                            base.ChangeMessage(LanguageResources.GetString("OperationFail"));
                        }
                        else
                        {
                            operationSuccess = true;
                            ExtPlatformReceivedFileSpec fileSpec = new ExtPlatformReceivedFileSpec();
                            // The stored path is the one reported by the driver after the receive,
                            // not the requested extr.localPath.
                            fileSpec.LocalPath = Iec103ExtPlatform.GetReceivedFileSpec();
                            // Every file from this worker is marked as not being a data model.
                            fileSpec.IsDatamodel = false;
                            resultList.Add(fileSpec);
                            
                            base.ChangeMessage(LanguageResources.GetString("OperationSuccess"));
                        }
                    }
                    catch (Exception ex)
                    {
                        operationFail = true;
                        EventLogger.Instance.WriteException(ex);

                        base.LogExtPlatformMessages(true);
                        base.ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("Exception"), ex.Message));
                        base.ChangeMessage(LanguageResources.GetString("OperationFail"));
                    }
                }
            }
            finally
            {
                // Runs on every exit from the try block, so the progress callback is always
                // removed.
                Iec103ExtPlatform.UnregisterProgressCallback();
            }

            // Example: two requested files with one received give SuccessWithWarning and one
            // ResultList entry; none received gives Error.
            if (operationSuccess)
            {
                BackgroundOperationStatus opStatus = BackgroundOperationStatus.Success;

                if (operationFail)
                {
                    opStatus = BackgroundOperationStatus.SuccessWithWarning;
                }

                return opStatus;
            }
            else
            {
                return BackgroundOperationStatus.Error;
            }
        }
    }
}
