/*
 * Holds the options for reading disturbance records on top of a copied GlobalConfig. The target
 * directory comes from the constructor, and the other fields are set afterwards.
 */
using ZenleZa.Data;
using System;

namespace ZenleZa.Cmd.CmdHelpers
{
    public class DisturbanceReaderConfig : GlobalConfig
    {
        public string DirPath;
        private string mComtradeFormat;
        public string Disturbances;
        public bool ShowList = false;

        public string ComtradeFormat
        {
            get
            {
                return mComtradeFormat;
            }
            set
            {
                // Only the exact strings "1991" and "2001" are accepted; anything else, including
                // null, throws.
                if (value != "1991" && value != "2001")
                {
                    throw new Exception("'--comtradeFormat' parameter should be 1991 or 2001.");
                }

                mComtradeFormat = value;
            }
        }

        public DisturbanceReaderConfig(GlobalConfig toCopy, string dirPath) : base(toCopy)
        {
            DirPath = dirPath;
        }
    }
}
