/*
 * Worker that sends a PSL file to the device or extracts one from it, as chosen by the direction
 * in a PslTransferConfig. Init accepts only a PslTransferConfig that has a data models folder set,
 * whatever the direction. Process passes the file path, group and CRC type, the last as its enum's
 * integer value, to manager.SendPSL or manager.ExtractPSL.
 */
using ZenleZa.Data;
using ZenleZa.Transfer.Common;
using System.Diagnostics;
using System.IO;
using System.Reflection;

namespace ZenleZa.Cmd.CmdHelpers
{
    internal class CmdPslTransferWorker : CmdAbstractTransferWorker
    {
        private PslTransferConfig config;

        protected override GlobalConfig Config()
        {
            return config;
        }

        protected override bool Init(object input)
        {
            config = input as PslTransferConfig;
            if (config == null)
            {
                Logger.Error("Unexpected configuration object.");
                Trace.WriteLine($"{Assembly.GetExecutingAssembly().GetName().Name}: Unexpected configuration. Passed config is '{input.ToString()}'.");
                return false;
            }

            if (string.IsNullOrEmpty(config.DataModelsFolderPath))
            {
                Logger.Error("Data models directory is not defined.");
                Trace.WriteLine($"{Assembly.GetExecutingAssembly().GetName().Name}: Unexpected configuration. Passed config is '{input.ToString()}'.");
                return false;
            }

            return true;
        }

        protected override bool Process()
        {
            // Only sending passes the file through Utils.CheckIfFileExists first; any direction
            // other than Send falls through to extraction.
            if (config.mTransferDirection == PslTransferConfig.TransferDirection.Send)
            {
                Utils.CheckIfFileExists(config.mFilePath);
                Logger.Info(string.Format("Sending '{0}' file...", Path.GetFileName(config.mFilePath)));
                // The cast turns EnhancedLogic, Logic and Full into 0, 1 and 2.
                return manager.SendPSL(transferDevice, config.mFilePath, config.mGroup, (int)config.mCrcType);
            }

            Logger.Info(string.Format("Extracting PSL to '{0}' file...", Path.GetFileName(config.mFilePath)));
            return manager.ExtractPSL(transferDevice, config.mFilePath, config.mGroup, (int)config.mCrcType);
        }
    }
}
