/*
 * Runs a connection test through EPro. It reads the order code from the EPro proxy of the device
 * that owns the connection, turns it into a /TC:oc= argument, adds the serial port or Ethernet
 * address and port, launches EPro, and waits until it stops or the worker is canceled. No file
 * path is passed. A missing proxy or an empty order code ends the run before launch.
 */
using System.Collections.Generic;
using System.ComponentModel;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library.Device;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Melrovex.Globalization;
using Studio.Logger;

namespace Studio.Data.Facade.Workers.EProWorkers
{
    public class EProTestConnectionWorker : EProAbstractWorker
    {
        private readonly IConnectionProxy mConnectionProxy;
        private readonly IDataFacade mDataFacade;

        public EProTestConnectionWorker(IConnectionProxy proxy, IDataFacade dataFacade, IFilesManager filesManager) : base(filesManager)
        {
            mConnectionProxy = proxy;
            mDataFacade = dataFacade;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            Succeeded = false;

            if (null == mConnectionProxy)
            {
                EventLogger.Instance.WriteError("Connection is not available");
                ChangeMessage(LanguageResources.GetString("PleaseDefineConnection") + ".");
                return;
            }

            //Order code input
            string orderCode = string.Empty;

            DataConnection connection = mConnectionProxy.Data as DataConnection;

            if (null != connection)
            {
                DataDevice device = connection.GetFirstParentByType<DataDevice>();

                if ((null != device) && (mDataFacade.Proxies.Contains(device)))
                {
                    // This uses the proxy's OrderCode, whereas quick connect uses DeviceType.
                    EProDeviceProxy epro = mDataFacade.Proxies[device] as EProDeviceProxy;

                    if (null != epro)
                        orderCode = epro.OrderCode;
                }
            }

            // The code is empty when there is no parent device, no facade proxy for it, or a proxy
            // that is not an EProDeviceProxy. That case is only logged: unlike a missing proxy, no
            // user message is set, and Succeeded stays false.
            if(string.IsNullOrEmpty(orderCode))
            {
                EventLogger.Instance.WriteError("Order code is not available");
                return;
            }

            // The order code is embedded in a single argument, so a code X1 becomes /TC:oc=X1. The
            // test arguments hold only this switch and the connection target.
            List<string> commands = new List<string>{
                "/TC:oc=" + orderCode
            };

            DataConnection connectionData = mConnectionProxy.Data as DataConnection;

            if (null != connectionData)
            {
                DataSerialConnection serialConnection = connectionData as DataSerialConnection;

                // Serial wins when the data is a DataSerialConnection. Otherwise only a
                // DataEthernetConnection adds a target, as /A: address and /T: port.
                if (null != serialConnection)
                    commands.Add("/C:" + serialConnection.Port);
                else
                {
                    DataEthernetConnection ethernetConnection = connectionData as DataEthernetConnection;

                    if (null != ethernetConnection)
                        commands.AddRange(new string[]{
                            "/A:" + ethernetConnection.EthernetAddress,
                            string.Format("/T:{0}",ethernetConnection.EthernetPort)
                            });
                }
            }

            ChangeMessage(LanguageResources.GetString("TestConnection") + "...");

            LaunchEPro(commands);

            // Spins until isRunning clears. Canceled returns immediately, and nothing here stops
            // EPro.
            while (isRunning)
            {
                if (Canceled)
                    return;
            }
        }
    }
}
