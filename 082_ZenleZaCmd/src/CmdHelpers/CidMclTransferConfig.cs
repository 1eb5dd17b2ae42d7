/*
 * Holds the options for a CID or MCL transfer on top of a copied GlobalConfig. The first
 * constructor sets up sending or extracting a file; the second sets up a bank switch and leaves
 * the file path and type unset.
 */
using ZenleZa.Data;
using ZenleZa.Transfer.Common.Interface;

namespace ZenleZa.Cmd.CmdHelpers
{
    public class CidMclTransferConfig : GlobalConfig
    {
        public string mFilePath;
        public FileType mFileType;
        public bool mSwitchBanks;
        public bool mExtractFile;
        public bool mActiveBank;

        public CidMclTransferConfig(GlobalConfig toCopy, string filePath, FileType fileType, bool activeBank = false, bool extractFile = false)
            : base(toCopy)
        {
            mFilePath = filePath;
            mFileType = fileType;
            mExtractFile = extractFile;
            mActiveBank = activeBank;
        }

        public CidMclTransferConfig(GlobalConfig toCopy, bool switchBanks)
            : base(toCopy)
        {
            mSwitchBanks = switchBanks;
            mExtractFile = false;
        }
    }
}
