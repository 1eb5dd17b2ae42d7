/*
 * Deletes a list of remote files on a device over an extended-platform connection, one file at a
 * time, and reports a combined status. DeleteFiles first checks, in this order, that the list is
 * non-empty, that the connection is extended-platform, that no other online operation holds the
 * communication lock, and that the connection test passes. Only after these checks does it
 * register the driver progress callback, and the finally block always unregisters it. Each file's
 * outcome is kept in two flags that decide between Success, SuccessWithWarning and Error.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Studio.Data.Driver.Iec103.ExtendedPlatform;
using Studio.Data.Facade;
using Studio.Data.Facade.Workers.ExtendedPlatform;
using Studio.Data.Library.Device.Connection;
using Melrovex.Globalization;
using Studio.Logger;

namespace Studio.View.Module.IEC103.Workers.ExtendedPlatform
{    
    public class ExtPlatformDeleteFilesWorker : AbstractExtPlatformWorker
    {
        /// <summary>
        /// Remote paths in the device's file system, sent to the device one by one in list order.
        /// </summary>
        protected List<string> mFilesToDelete;

        public ExtPlatformDeleteFilesWorker(IConnectionProxy conn, IDataFacade facade, List<string> filesToDelete) : base(conn, facade)
        {
            this.mFilesToDelete = filesToDelete;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            base.Status = DeleteFiles();
        }

        private BackgroundOperationStatus DeleteFiles()
        {
            // A null or empty list fails at once, with no message.
            if (mFilesToDelete == null || mFilesToDelete.Count <= 0)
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
            // The driver message list is cleared, so a connection failure logs only messages from
            // this run.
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

                // The connection's cancel flag is reset before the worker's own Canceled check, so
                // only a cancel on this worker stops the run here.
                ConnectionProxy.ResetCancel();

                if (Canceled)
                {
                    return BackgroundOperationStatus.Error;
                }

                base.ChangeMessage(LanguageResources.GetString("DeletingFiles"));
                foreach (string remotePathToDelete in mFilesToDelete)
                {
                    // A cancel between files returns Error even when some files were already
                    // deleted.
                    if (Canceled)
                    {
                        return BackgroundOperationStatus.Error;
                    }

                    // The list is cleared before each file, so the messages logged for a failure
                    // come from this file's delete call.
                    Iec103ExtPlatform.ClearMsgList();

                    try
                    {
                        base.ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("DeletingFile"), remotePathToDelete));
                        int result = ConnectionProxy.ExtPlatformConnProxyCommonTasks.DeleteExtPlatformFile(remotePathToDelete);
                        // A negative driver result means failure and is translated into a
                        // localized message; zero or positive counts as deleted.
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
                // Unregistering in finally also covers the early returns inside the try block.
                Iec103ExtPlatform.UnregisterProgressCallback();
            }

            // Example: three files with two deleted and one failed give SuccessWithWarning; all
            // failed gives Error; all deleted gives Success.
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
