using Studio.Data.Library;

using Studio.View.Module.General.TLV.Elements.FileFolder;

namespace Studio.View.Module.IEC103.TLV.Elements
{
    /// <summary>
    /// Implements an TLV element for Inner Disturbance Records File Folder element.
    /// </summary>
    public class IEC103S30InnerDisturbanceRecordsFolderTLVElement : FileFolderTLVElement
    {
        #region Constructor

        public IEC103S30InnerDisturbanceRecordsFolderTLVElement(AbstractFileFolderProxy el) : base(el)
        {
        }

        #endregion

        #region Properties

        public override int SortIndex
        {
            get { return 120; }
        }
        #endregion Properties

    }
}
