/*
 * Runs as a background operation that has an S30 device create its daily log, in Excel format or
 * not, using helpers from AbstractS30Worker. CreateProtWork runs its steps in order: test the
 * connection, reset the proxy's cancel state, connect, then create the log. It checks for
 * cancellation between steps and stops with Error at the first non-zero result, showing that
 * step's message. Exceptions are logged and reported as OperationFail. The finally block
 * disconnects Iec103S30 on every exit path.
 */
using System;
using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.Workers.S30;
using Studio.Data.Library.Device.Connection;
using Studio.Logger;
using Studio.Data.Driver.Iec103.S30;
namespace Studio.View.Module.IEC103.Workers.S30
{
    internal class S30CreateProtWorker : AbstractS30Worker
    {
        private bool formatExcel;
        public S30CreateProtWorker(IDataFacade facade, IConnectionProxy connProxy, bool formatExcel) : base(connProxy,facade)
        {
            this.formatExcel = formatExcel;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            // The method's result becomes the operation Status directly.
            Status = CreateProtWork();
        }

        private BackgroundOperationStatus CreateProtWork()
        {
            try
            {
                if (!TestConnection())
                {
                    LogTestConnection(ConnectionProxy, false);
                    StatusErrorId = "ConnectionFail";
                    return BackgroundOperationStatus.Error;
                }

                // Cancel state is reset before the cancel checks below, so only a cancel raised
                // during this run stops the work.
                ConnectionProxy.ResetCancel();

                if (Canceled)
                {
                    // A cancelled run returns Error without adding its own message.
                    return BackgroundOperationStatus.Error;
                }

                ChangeMessage(string.Format("{0}...", LanguageResources.GetString("CreatingDailyLog")));

                string message;

                if (Connect(out message) != 0)
                {
                    ChangeMessage(message);
                    return BackgroundOperationStatus.Error;
                }

                if (Canceled)
                {
                    return BackgroundOperationStatus.Error;
                }

                if (CreateProt(formatExcel, out message) != 0)
                {
                    ChangeMessage(message);
                    return BackgroundOperationStatus.Error;
                }
                
                 
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
                ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("Exception"), ex.Message));
                ChangeMessage(LanguageResources.GetString("OperationFail"));
                return BackgroundOperationStatus.Error;
            }
            finally
            {
                // Runs on every return path, including a failed connection test before Connect, so
                // the disconnect must cope with a session that was never opened.
                Iec103S30.Disconnect();
            }


            ChangeMessage(LanguageResources.GetString("OperationSuccess"));
            return BackgroundOperationStatus.Success;
        }

    }
}
