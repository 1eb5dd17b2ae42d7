/*
 * Worker that reads disturbance records from the device. Init accepts only a
 * DisturbanceReaderConfig, and Process passes its target directory, COMTRADE format and
 * disturbance selection string to manager.ExtractDisturbance and returns that result.
 */
using ZenleZa.Data;
using ZenleZa.Transfer.Common;
using System.Diagnostics;
using System.Reflection;

namespace ZenleZa.Cmd.CmdHelpers
{
    internal class CmdDisturbanceReaderWorker : CmdAbstractTransferWorker
    {
        private DisturbanceReaderConfig config;

        protected override GlobalConfig Config()
        {
            return config;
        }

        protected override bool Init(object input)
        {
            // Any other object type leaves config null, so Init logs it and returns false.
            config = input as DisturbanceReaderConfig;
            if (config == null)
            {
                Logger.Error("Unexpected configuration object.");
                Trace.WriteLine($"{Assembly.GetExecutingAssembly().GetName().Name}: Unexpected configuration. Passed config is '{input.ToString()}'.");
                return false;
            }

            return true;
        }

        protected override bool Process()
        {
            return manager.ExtractDisturbance(transferDevice, config.DirPath, config.ComtradeFormat, config.Disturbances);
        }
    }
}
