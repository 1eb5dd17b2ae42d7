/*
 * File-folder TLV element whose only addition is a fixed sort index of 50, above the DNP folder's
 * 40 and the PSL folder's 30.
 */
using Studio.Data.Library;
using Studio.View.Module.General.TLV.Elements.FileFolder;

namespace Studio.View.Module.Courier.TLV.Elements
{
    public class CourierMenuFolderTLVElement : FileFolderTLVElement
    {
        public CourierMenuFolderTLVElement(AbstractFileFolderProxy el) : base(el)
        {
        }

        public override int SortIndex
        {
            get { return 50; }
        }
    }
}
