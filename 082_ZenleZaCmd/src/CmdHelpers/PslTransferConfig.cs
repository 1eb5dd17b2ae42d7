/*
 * Holds the file path, direction, CRC type and group for a PSL transfer on top of a copied
 * GlobalConfig. Only the path and direction come from the constructor, and the direction cannot
 * change afterwards.
 */
using ZenleZa.Data;

namespace ZenleZa.Cmd.CmdHelpers
{
    public class PslTransferConfig : GlobalConfig
    {
        public enum TransferDirection { Extract, Send };
        public enum CrcType { EnhancedLogic, Logic, Full };

        public string mFilePath;
        public TransferDirection mTransferDirection { get; }
        public CrcType mCrcType;
        public int mGroup = -1;

        public PslTransferConfig(GlobalConfig toCopy, string filePath, TransferDirection dir)
            : base(toCopy)
        {
            mFilePath = filePath;
            mTransferDirection = dir;
        }
    }
}
