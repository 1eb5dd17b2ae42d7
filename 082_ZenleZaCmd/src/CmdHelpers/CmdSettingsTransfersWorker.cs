/*
 * Worker that moves settings between a file and the device as described by a TransferConfig. Init
 * accepts only a TransferConfig and requires a data models folder only for extraction. Process
 * downloads settings into TransferPath when extracting; otherwise it sends the file, also passing
 * the device configuration's IgnoreProtocolBit, and returns the manager's result.
 */
using ZenleZa.Data;
using ZenleZa.Transfer.Common;
using System.Diagnostics;
using System.IO;
using System.Reflection;

namespace ZenleZa.Cmd.CmdHelpers
{
    internal class CmdSettingsTransfersWorker : CmdAbstractTransferWorker
    {
        private TransferConfig config;

        protected override GlobalConfig Config()
        {
            return config;
        }

        protected override bool Init(object input)
        {
            // Any other object type leaves config null, which is logged before Init fails.
            config = input as TransferConfig;
            if (config == null)
            {
                Logger.Error("Unexpected configuration object.");
                Trace.WriteLine($"{Assembly.GetExecutingAssembly().GetName().Name}: Unexpected configuration. Passed config is '{input.ToString()}'.");
                return false;
            }

            // Sending runs without a data models folder; only extraction is rejected when the
            // folder is empty or null.
            if (config.mTransferDirection == TransferConfig.TransferDirection.Extract && string.IsNullOrEmpty(config.DataModelsFolderPath))
            {
                Logger.Error("Data models directory is not defined.");
                Trace.WriteLine($"{Assembly.GetExecutingAssembly().GetName().Name}: Unexpected configuration. Passed config is '{input.ToString()}'.");
                return false;
            }

            return true;
        }

        protected override bool Process()
        {
            bool result;
            // Any direction other than Extract is treated as sending.
            if (config.mTransferDirection == TransferConfig.TransferDirection.Extract)
            {
                Logger.Info(string.Format("Extracting settings to '{0}' file...", Path.GetFileName(config.TransferPath)));
                result = manager.DownloadSettings(transferDevice, config.TransferPath, config.PreferredDataModelLanguage);
            }
            else
            {
                Logger.Info("Sending settings...");
                result = manager.SendSettings(transferDevice, config.TransferPath, deviceConfig.IgnoreProtocolBit, config.PreferredDataModelLanguage);
            }

            return result;
        }
    }
}
