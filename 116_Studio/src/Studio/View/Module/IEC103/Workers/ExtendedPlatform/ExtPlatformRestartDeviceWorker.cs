/*
 * Restarts the device over an extended-platform connection through the inherited restart logic. On
 * completion it sets the success message identifier before base completion runs. The error list
 * wrapper is set up with the restart-device source in the constructor.
 */
using System.ComponentModel;
using Studio.Data.Driver;
using Studio.Data.Facade;
using Studio.Data.Library.Device;
using Studio.Data.Facade.Workers.ExtPlatform;
using Studio.Data.Library.Device.Connection;

namespace Studio.View.Module.IEC103.Workers.ExtendedPlatform
{
    public class ExtPlatformRestartDeviceWorker : AbstactExtPlatformRestartWorker
    {
        #region ExtPlatformRestartDeviceWorker Constructor
        /// <summary>
        /// Class constructor
        /// </summary>
        /// <param name="conn">Reference to the client connection</param>
        /// <param name="facade">Data Facade</param>
        public ExtPlatformRestartDeviceWorker(IConnectionProxy conn, IDataFacade facade) : base(conn, facade)
        {
            // The wrapper is set up at construction, before any work starts, and is tagged with
            // the restart-device source.
            InitErrorListWrapper(conn, AErrorListWrapper.ErrorListSource.RestartDevice);
        }
        #endregion

        #region BackgroundWorker methods override
        /// <summary>
        /// DoWork method override
        /// </summary>
        /// <param name="e"></param>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            base.Status = RestartDevice();
        }

        /// <summary>
        /// RunWorkerCompleted method override
        /// </summary>
        /// <param name="e"></param>
        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            try
            {
                // Setting StatusSuccessId before base.OnRunWorkerCompleted lets the base
                // completion use the post-restart message; the finally block makes sure base
                // completion runs.
                StatusSuccessId = "AfterRestartMessage";
            }
            finally
            {
                base.OnRunWorkerCompleted(e);
            }
        }
        #endregion
    }
}
