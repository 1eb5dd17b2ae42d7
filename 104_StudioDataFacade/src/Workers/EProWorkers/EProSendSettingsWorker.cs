/*
 * Launches EPro to send the file at mFilePath, showing a SendingFile message. The arguments are
 * the quoted path, batch options, /S, and a serial or Ethernet target from the connection proxy.
 * The worker then waits until EPro stops or the worker is canceled. A missing proxy or a missing
 * file ends the run before launch, with Succeeded left false.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Melrovex.Globalization;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.Logger;

namespace Studio.Data.Facade.Workers.EProWorkers
{
    public class EProSendSettingsWorker : EProAbstractWorker
    {
        private readonly IConnectionProxy mConnectionProxy;
        private readonly string mFilePath;

        public EProSendSettingsWorker(string filePath, IConnectionProxy proxy, IFilesManager filesManager) : base(filesManager)
        {
            mConnectionProxy = proxy;
            mFilePath = filePath;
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

            // The file must exist at launch time. A missing file is reported to the user with its
            // path appended.
            if(!System.IO.File.Exists(mFilePath))
            {
                ChangeMessage(LanguageResources.GetString("FileNotExistOnDisk") + ": " + mFilePath + ".");
                return; 
            }

            // The /B: value packs three options, joined by |, into one argument. Unlike quick
            // connect, no order code is passed.
            List<string> commands = new List<string>{
                string.Format("\"{0}\"", mFilePath),
                "/B:exit|noversion|noupdate",
                "/S",
            };

            DataConnection connectionData = mConnectionProxy.Data as DataConnection;

            if (null != connectionData)
            {
                DataSerialConnection serialConnection = connectionData as DataSerialConnection;

                // A serial connection adds /C: with its port. Otherwise an Ethernet connection
                // adds /A: and /T:, and any other type adds neither.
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

            ChangeMessage(LanguageResources.GetString("SendingFile") + "...");

            LaunchEPro(commands);

            // Busy-waits on isRunning. A cancel returns at once, without waiting for EPro to end.
            while (isRunning)
            {
                if (Canceled)
                    return;
            }
        }
    }
}
