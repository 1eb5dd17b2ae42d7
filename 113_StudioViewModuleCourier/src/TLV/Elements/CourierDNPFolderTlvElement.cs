/*
 * Wraps a file-folder proxy as a file-folder TLV element that reports a fixed sort index of 40.
 */
using Studio.Data.Library;
using Studio.View.Module.General.TLV.Elements.FileFolder;

namespace Studio.View.Module.Courier.TLV.Elements
{
    public class CourierDNPFolderTLVElement : FileFolderTLVElement
    {
        public CourierDNPFolderTLVElement(AbstractFileFolderProxy el) : base(el)
        {
        }

        public override int SortIndex { get { return 40; } }
    }
}
