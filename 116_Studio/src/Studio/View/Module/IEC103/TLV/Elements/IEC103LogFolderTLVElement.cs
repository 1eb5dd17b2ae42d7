/*
 * Explorer tree node for a log file folder with sort rank 80 and fixed icon indexes that ignore
 * the folder's data and state.
 */
using System.Windows.Forms;

using Studio.Data.Library;

using Studio.View.Module.General.TLV.Elements.FileFolder;

namespace Studio.View.Module.IEC103.TLV.Elements
{
    /// <summary>
    /// Implements an TLV element for a Log File Folder element.
    /// </summary>
    public class IEC103LogFolderTLVElement : FileFolderTLVElement
    {
        #region Constructor

        public IEC103LogFolderTLVElement(AbstractFileFolderProxy el)
            : base(el)
        {
        }

        #endregion

        #region Properties
        public override int SortIndex
        {
            get { return 80; }
        }
        #endregion Properties

        #region Overrided image & icon indexes
        /// <summary>
        /// These are constant indexes, so unlike the IEC 61850 folder nodes this node never
        /// switches to a grey icon.
        /// </summary>
        public override int IndexExpandedIcon
        {
            get { return 13; }//folder opened
        }

        public override int IndexIcon
        {
            get { return 14; }//folder closed
        }

        #endregion 
    }
}
