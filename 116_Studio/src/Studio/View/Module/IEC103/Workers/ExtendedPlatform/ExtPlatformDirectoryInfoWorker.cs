/*
 * Fetches a directory listing from a device over an extended-platform connection and exposes it
 * through ResultList. GetDirectoryListing runs the shared guard sequence: extended-platform
 * connection, communication lock, then connection test. After that it registers the progress
 * callback and asks the connection for either the default or the custom listing of the given path.
 * A null listing or an exception ends the run with Error, and the callback is unregistered in
 * every case.
 */
using Melrovex.Globalization;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Studio.Data.Driver.Iec103.ExtendedPlatform;
using Studio.Data.Facade;
using Studio.Data.Facade.Workers.ExtendedPlatform;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Logger;

namespace Studio.View.Module.IEC103.Workers.ExtendedPlatform
{
    public class ExtPlatformDirectoryInfoWorker : AbstractExtPlatformWorker
    {
        /// <summary>
        /// Chooses which listing call is made; both pass the same remote path.
        /// </summary>
        public enum DirectoryInfoWorkerOperation
        {
            OpenDefault,
            OpenCustom
        }

        private string remotePathToOpen = null;
        private DirectoryInfoWorkerOperation operation;
        /// <summary>
        /// Holds the last listing, or null when the last run failed or has not run yet.
        /// </summary>
        private List<ExtPlatformDirectoryInfo> resultList = null;
        public List<ExtPlatformDirectoryInfo> ResultList { get { return resultList; } }

        public ExtPlatformDirectoryInfoWorker(IConnectionProxy conn, IDataFacade facade, DirectoryInfoWorkerOperation operation, string remotePathToOpen)
            : base(conn, facade)
        {
            this.remotePathToOpen = remotePathToOpen;
            this.operation = operation;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            base.Status = GetDirectoryListing();
        }

        private BackgroundOperationStatus GetDirectoryListing()
        {
            // Reset first, so a caller reading ResultList after a failed run never sees an earlier
            // listing.
            resultList = null;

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

                // The connection's cancel flag is cleared before the worker checks its own
                // Canceled flag.
                ConnectionProxy.ResetCancel();

                if (Canceled)
                {
                    return BackgroundOperationStatus.Error;
                }

                base.ChangeMessage(string.Format("{0}...", LanguageResources.GetString("RetrievingDirectoryListing")));
                // The list is cleared again after the connection test, so messages logged on a
                // failed listing come only from the listing call.
                Iec103ExtPlatform.ClearMsgList();

                // Every value other than OpenCustom, including OpenDefault, takes the default
                // listing call.
                if (operation == DirectoryInfoWorkerOperation.OpenCustom)
                {
                    resultList = ConnectionProxy.ExtPlatformConnProxyCommonTasks.GetDirectoryListingCustom(remotePathToOpen);
                }
                else
                {
                    resultList = ConnectionProxy.ExtPlatformConnProxyCommonTasks.GetDirectoryListingDefault(remotePathToOpen);
                }

                // A null listing is the only failure signal checked here; an empty list counts as
                // success.
                if (resultList == null)
                {
                    base.LogExtPlatformMessages(true);
                    base.ChangeMessage(LanguageResources.GetString("OperationFail"));
                    return BackgroundOperationStatus.Error;
                }
            }
            catch (Exception ex)
            {
                Studio.Logger.EventLogger.Instance.WriteException(ex);
                base.LogExtPlatformMessages(true);
                base.ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("Exception"), ex.Message));
                base.ChangeMessage(LanguageResources.GetString("OperationFail"));
                return BackgroundOperationStatus.Error;
            }
            finally
            {
                // Runs on every exit from the try block, including the early returns, so the
                // callback never stays registered.
                Iec103ExtPlatform.UnregisterProgressCallback();
            }
            
            base.ChangeMessage(LanguageResources.GetString("OperationSuccess"));
            return BackgroundOperationStatus.Success;
        }
    }
}
