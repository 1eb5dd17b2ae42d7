/*
 * File-folder TLV element whose only addition is a fixed sort index of 30, below the DNP folder
 * (40) and the menu folder (50).
 */
using Studio.Data.Library;
using Studio.View.Module.General.TLV.Elements.FileFolder;

namespace Studio.View.Module.Courier.TLV.Elements
{
    public class CourierPSLFolderTLVElement : FileFolderTLVElement
    {
        public CourierPSLFolderTLVElement(AbstractFileFolderProxy el) : base(el)
        {
        }

        public override int SortIndex
        {
            get { return 30; }
        }
    }
}
