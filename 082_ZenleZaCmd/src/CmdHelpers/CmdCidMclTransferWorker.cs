/*
 * Carries out one CID or MCL operation described by a CidMclTransferConfig: a bank switch, an
 * extraction of a file from the device, or sending a file to it. Init accepts only a
 * CidMclTransferConfig and, unless the operation is a bank switch, requires a data models folder.
 * Process checks the flags in a fixed order, so a bank switch wins over extraction, and sending is
 * the fallback when neither flag is set.
 */
using ZenleZa.Data;
using ZenleZa.Transfer.Common;
using ZenleZa.Transfer.Common.Interface;
using System.Diagnostics;
using System.IO;
using System.Reflection;

namespace ZenleZa.Cmd.CmdHelpers
{
    internal class CmdCidMclTransferWorker : CmdAbstractTransferWorker
    {
        private CidMclTransferConfig config;

        protected override GlobalConfig Config()
        {
            return config;
        }

        protected override bool Init(object input)
        {
            config = input as CidMclTransferConfig;
            if (config == null)
            {
                Logger.Error("Unexpected configuration object.");
                Trace.WriteLine($"{Assembly.GetExecutingAssembly().GetName().Name}: Unexpected configuration. Passed config is '{input.ToString()}'.");
                return false;
            }

            // Only a bank switch may run without a data models folder; sending and extracting a
            // file both need one here.
            if (!config.mSwitchBanks && string.IsNullOrEmpty(config.DataModelsFolderPath))
            {
                Logger.Error("Data models directory is not defined.");
                Trace.WriteLine($"{Assembly.GetExecutingAssembly().GetName().Name}: Unexpected configuration. Passed config is '{input.ToString()}'.");
                return false;
            }

            return true;
        }

        protected override bool Process()
        {
            if (config.mSwitchBanks)
            {
                // For these three connection types the bank switch is preceded by a warning that
                // the connection will be lost, but the switch still runs.
                if (deviceConfig.Conn.PortType == Studio.Data.Model.Configuration.PortTypeEnum.IE_CID_USB
                    || deviceConfig.Conn.PortType == Studio.Data.Model.Configuration.PortTypeEnum.IE_CID_HID
                    || deviceConfig.Conn.PortType == Studio.Data.Model.Configuration.PortTypeEnum.IE_CID_CURRENT_LOOP)
                {
                    Logger.Warning("The connection will be lost after switching bank.");
                }

                Logger.Info("Switching banks...");
                return manager.SwitchBanks(transferDevice);
            }
            else if (config.mExtractFile)
            {
                // Any file type other than CID is reported as MCL in the log message.
                Logger.Info(string.Format("Extracting {0} to '{1}' file...", config.mFileType == FileType.CID ? "CID" : "MCL", Path.GetFileName(config.mFilePath)));
                return manager.ExtractFile(transferDevice, config.mFilePath, config.mFileType, config.mActiveBank);
            }

            // Only sending passes the file through Utils.CheckIfFileExists; extraction writes to
            // the path as given.
            Utils.CheckIfFileExists(config.mFilePath);
            Logger.Info(string.Format("Sending '{0}' file...", Path.GetFileName(config.mFilePath)));
            return manager.SendFile(transferDevice, config.mFilePath, config.mFileType, deviceConfig.Conn.TryCount);
        }
    }
}
