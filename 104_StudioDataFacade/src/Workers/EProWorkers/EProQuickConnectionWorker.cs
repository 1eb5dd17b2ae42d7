/*
 * Builds a quick-connect argument list for the external EPro program, launches it through the base
 * worker, and then waits until EPro stops or the worker is canceled. The arguments are the quoted
 * file path, a /QC: switch with the device type from the EPro proxy of the connection's parent
 * device, and a serial or Ethernet target. Succeeded is cleared before any check, so an early
 * return leaves the run marked as not succeeded.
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
    public class EProQuickConnectionWorker : EProAbstractWorker
    {
        private readonly IConnectionProxy mConnectionProxy;
        private readonly IDataFacade mDataFacade;
        private string mFilePath;

        public EProQuickConnectionWorker(string filePath, IConnectionProxy proxy, IDataFacade dataFacade, IFilesManager filesManager) : base(filesManager)
        {
            mConnectionProxy = proxy;
            mDataFacade = dataFacade;
            mFilePath = filePath;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            Succeeded = false;

            // A missing proxy is logged and shown to the user, and the run ends before EPro is
            // launched.
            if (null == mConnectionProxy)
            {
                EventLogger.Instance.WriteError("Connection is not available");
                ChangeMessage(LanguageResources.GetString("PleaseDefineConnection") + ".");
                return;
            }

            string orderCode = string.Empty;

            DataConnection connection = mConnectionProxy.Data as DataConnection;

            if (null != connection)
            {
                // The device is the first parent of type DataDevice. It is used only if the facade
                // holds a proxy for it. If there is no device, no proxy, or the proxy is not an
                // EProDeviceProxy, the code stays empty and the argument is a bare /QC:.
                DataDevice device = connection.GetFirstParentByType<DataDevice>();

                if ((null != device) && (mDataFacade.Proxies.Contains(device)))
                {
                    EProDeviceProxy epro = mDataFacade.Proxies[device] as EProDeviceProxy;

                    if (null != epro)
                        orderCode = epro.DeviceType;
                }
            }

            // The path is wrapped in double quotes, so C:\My Files\a.cfg is passed as "C:\My
            // Files\a.cfg".
            List<string> commands = new List<string>{
                string.Format("\"{0}\"", mFilePath),
                "/QC:" + orderCode
            };

            DataConnection connectionData = mConnectionProxy.Data as DataConnection;

            if (null != connectionData)
            {
                // Serial is tested first. An Ethernet connection adds two switches, so port 502
                // gives /T:502 after the /A: address. Any other connection type adds no target.
                DataSerialConnection serialConnection = connectionData as DataSerialConnection;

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

            ChangeMessage(LanguageResources.GetString("QuickConnect") + "...");

            LaunchEPro(commands);

            // Polls isRunning in a tight loop. Returning on Canceled leaves the method while EPro
            // may still be running.
            while (isRunning)
            {
                if (Canceled)
                    return;
            }
        }
    }
}
