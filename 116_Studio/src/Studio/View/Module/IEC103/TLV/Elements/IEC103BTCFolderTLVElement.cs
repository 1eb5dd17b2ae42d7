/*
 * Explorer tree node for an IEC 103 BTC file folder that adds nothing to the generic file-folder
 * node except a fixed sort rank of 30.
 */
using System.Windows.Forms;


using Studio.Data.Library;
using Studio.View.Library;
using Studio.Data.Model.Configuration;

using Studio.View.Module.General.TLV.Elements.FileFolder;

namespace Studio.View.Module.IEC103.TLV.Elements
{
    public class IEC103BTCFolderTLVElement : FileFolderTLVElement
    {
        public IEC103BTCFolderTLVElement(AbstractFileFolderProxy el) : base(el)
        {
        }

        public override int SortIndex
        {
            get { return 30; }
        }
    }
}
