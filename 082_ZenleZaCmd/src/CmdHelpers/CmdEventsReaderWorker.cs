/*
 * Worker that reads events from the device into the file named by an EventsReaderConfig, selecting
 * them either by a count of events or by a date range.
 */
using ZenleZa.Data;
using ZenleZa.Transfer.Common;
using System;
using System.Diagnostics;
using System.Reflection;

namespace ZenleZa.Cmd.CmdHelpers
{
    internal class CmdEventsReaderWorker : CmdAbstractTransferWorker
    {
        private EventsReaderConfig config;

        protected override GlobalConfig Config()
        {
            return config;
        }

        protected override bool Init(object input)
        {
            config = input as EventsReaderConfig;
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
            // Int32.MinValue is the same value as EventsReaderConfig.EVT_NUM_NOT_SET and the
            // field's default, so any other count selects extraction by number. Otherwise DateFrom
            // and DateTo are used, holding DateTime's default if they were never set.
            if (config.EventsNumToExtract != Int32.MinValue)
            {
                return manager.ExtractEvents(transferDevice, config.FilePath, config.EventsNumToExtract);
            }
            else
            {
                return manager.ExtractEvents(transferDevice, config.FilePath, config.DateFrom, config.DateTo);
            }
        }
    }
}
