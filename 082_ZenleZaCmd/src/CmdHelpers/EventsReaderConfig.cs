/*
 * Holds the target file and the selection for reading events, either a count or a date range, on
 * top of a copied GlobalConfig.
 */
using ZenleZa.Data;
using System;

namespace ZenleZa.Cmd.CmdHelpers
{
    public class EventsReaderConfig : GlobalConfig
    {
        public const int EVT_NUM_NOT_SET = Int32.MinValue;

        public string FilePath;
        public DateTime DateFrom;
        public DateTime DateTo;
        public int EventsNumToExtract = Int32.MinValue;

        public EventsReaderConfig(GlobalConfig toCopy, string filePath) : base(toCopy)
        {
            FilePath = filePath;
        }
    }
}
