/*
 * Worker that writes the cells parsed into a CellWriterConfig to the device. Init keeps the passed
 * object only if it is a CellWriterConfig, and Process hands its cells, preferred data model
 * language and missing-cell flag to manager.SendCells.
 */
using ZenleZa.Data;
using ZenleZa.Transfer.Common;
using System.Diagnostics;
using System.Reflection;

namespace ZenleZa.Cmd.CmdHelpers
{
    internal class CmdCellWriterWorker : CmdAbstractTransferWorker
    {
        private CellWriterConfig config;

        protected override GlobalConfig Config()
        {
            return config;
        }

        protected override bool Init(object input)
        {
            // An object of any other type leaves config null, so Init logs it and returns false.
            config = input as CellWriterConfig;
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
            return manager.SendCells(transferDevice, config.cells, config.PreferredDataModelLanguage, config.continueOnMissingCell);
        }
    }
}
