/*
 * Explorer tree node for a menu file folder; it keeps all generic file-folder behavior and only
 * fixes its sort rank at 50.
 */
using System.Windows.Forms;

using Studio.Data.Library;

using Studio.View.Module.General.TLV.Elements.FileFolder;

namespace Studio.View.Module.IEC103.TLV.Elements
{
    public class IEC103MenuFolderTLVElement : FileFolderTLVElement
    {
        #region Constructor

        public IEC103MenuFolderTLVElement(AbstractFileFolderProxy el) : base(el)
        {
        }

        #endregion

        #region Properties

        public override int SortIndex
        {
            get { return 50; }
        }

        #endregion Properties 
    }
}
