/*
 * Restarts a device over an extended-platform connection as a background operation, returning
 * Success or Error and reporting progress through ChangeMessage. Derived workers call
 * RestartDevice, which refuses to run unless the connection is an extended-platform one and
 * CheckCommunicationLock returns false. It then tests the link, registers a progress callback and
 * issues the restart through the proxy. A negative result code or an exception logs the driver's
 * message list and reports a failure message, and the callback is unregistered on every exit from
 * the try block.
 */
using Melrovex.Globalization;
using Studio.Data.Driver.Iec103.ExtendedPlatform;
using Studio.Data.Facade.Workers.ExtendedPlatform;
using Studio.Data.Library.Device.Connection;
using Studio.Logger;
using System;

namespace Studio.Data.Facade.Workers.ExtPlatform
{
    /// <summary>
    /// Class allowing to restart a device
    /// </summary>
    public abstract class AbstactExtPlatformRestartWorker : AbstractExtPlatformWorker
    {

        #region Constructors and Finalizers

        /// <summary>
        /// Only forwards the connection proxy and facade to the base worker.
        /// </summary>
        public AbstactExtPlatformRestartWorker(IConnectionProxy conn, IDataFacade facade) : base(conn, facade) { }
        #endregion

        #region Methods

        /// <summary>
        /// Permits to restart the device
        /// </summary>
        protected BackgroundOperationStatus RestartDevice()
        {
            /// Check connection
            if (!ConnectionProxy.IsExtPlatformConnection)
            {
                ChangeMessage(LanguageResources.GetString("FunctionalityAvailableForPx30ExtendedPlatformConnectionsOnly"));
                return BackgroundOperationStatus.Error;
            }

            // A true result aborts with the one-operation-at-a-time message before the driver
            // message list is cleared or a callback is registered.
            if (CheckCommunicationLock())
            {
                ChangeMessage(LanguageResources.GetString("OnlyOneOnlineOppAtTime"));
                return BackgroundOperationStatus.Error;
            }
            // Cleared so a failed connection test logs only messages from this attempt.
            Iec103ExtPlatform.ClearMsgList();
            try
            {
                if (!TestConnection())
                {
                    LogExtPlatformMessages(true);
                    LogTestConnection(ConnectionProxy, false);
                    StatusErrorId = "ConnectionFail";
                    return BackgroundOperationStatus.Error;
                }

                Iec103ExtPlatform.RegisterProgressCallback(progressCallback);
                // The worker's Canceled flag is checked after the proxy's cancel state is reset,
                // and a cancel returns Error without a message.
                ConnectionProxy.ResetCancel();

                if (Canceled)
                {
                    return BackgroundOperationStatus.Error;
                }
                ChangeMessage(LanguageResources.GetString("DeviceRestartInProgress"));
                // Cleared again so a restart failure logs only the restart's messages, not those
                // from the connection test.
                Iec103ExtPlatform.ClearMsgList();

                int result = ConnectionProxy.ExtPlatformConnProxyCommonTasks.RestartDevice();

                // A negative code is shown as its localized message before the generic failure
                // text.
                if (result < 0)
                {
                    LogExtPlatformMessages(true);
                   
                    this.ChangeMessage(Toolbox.GetExtPlatformLocalizedMessage(result));                    
                    ChangeMessage(LanguageResources.GetString("OperationFail"));
                    return BackgroundOperationStatus.Error;
                }

            }
            catch (Exception e)
            {
                EventLogger.Instance.WriteException(e);
                LogExtPlatformMessages(true);
                ChangeMessage(String.Format("{0}: {1}", LanguageResources.GetString("Exception"), e.Message));
                ChangeMessage(LanguageResources.GetString("OperationFail"));
                return BackgroundOperationStatus.Error;
            }
            finally
            {
                Iec103ExtPlatform.UnregisterProgressCallback();
            }

            // Reached only when the restart returned zero or more.
            ChangeMessage(LanguageResources.GetString("OperationSuccess"));
            return BackgroundOperationStatus.Success;
        }
        #endregion
    }
}
