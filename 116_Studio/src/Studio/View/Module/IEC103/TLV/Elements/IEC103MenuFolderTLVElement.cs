using System.Windows.Forms;

using Studio.Data.Library;
using Studio.View.Library.TLV;
using Studio.View.Library.DataGridViewer;
using Studio.View.Library.Controls;

using Studio.View.Module.IEC103.Resources;
using Studio.View.Module.General.TLV.Elements.FileFolder;
using Studio.View.Module.General.TLV.Menus;
using Studio.View.Module.Device.UI;

namespace Studio.View.Module.IEC103.TLV.Elements
{
    /// <summary>
    /// Explorer node for the menu folder; SortIndex 50 places it before the IEC 61850 folders.
    /// </summary>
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
