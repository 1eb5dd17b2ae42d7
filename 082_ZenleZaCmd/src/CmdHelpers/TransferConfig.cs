/*
 * Holds the settings file path and the direction for a settings transfer on top of a copied
 * GlobalConfig, and checks both in the constructor.
 */
using ZenleZa.Data;
using ZenleZa.Transfer.Common;
using System;
using System.Collections.Generic;

namespace ZenleZa.Cmd.CmdHelpers
{
    public class TransferConfig : GlobalConfig
    {
        public string TransferPath { get; set; }

        public enum TransferDirection { Extract, Send };
        public TransferDirection mTransferDirection { get; }

        public TransferConfig(GlobalConfig toCopy, List<string> pathList, TransferDirection dir)
            : base(toCopy)
        {
            mTransferDirection = dir;

            // Exactly one path is required. For sending, it is also passed to
            // Utils.CheckIfFileExists, while an extraction target is stored unchecked.
            if (pathList.Count != 1)
            {
                throw new Exception("Path to setting file expected.");
            }
            string path = pathList[0];
            if (mTransferDirection == TransferDirection.Send)
            {
                Utils.CheckIfFileExists(path);
            }

            TransferPath = path;
        }
    }
}
