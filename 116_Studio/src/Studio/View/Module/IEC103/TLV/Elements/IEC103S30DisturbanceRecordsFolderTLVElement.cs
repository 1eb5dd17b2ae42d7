/*
 * Explorer tree node for the S30 disturbance records folder with sort rank 110 and fixed open and
 * closed folder icon indexes.
 */
using System.Windows.Forms;

using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Model.Configuration;

using Studio.View.Module.General.TLV.Elements.FileFolder;
using Studio.View.Library;
using Studio.Data.Facade.Workers;
using Studio.View.Module.IEC103.Workers;
using Studio.Settings.Properties;
using Studio.Data.Facade;

namespace Studio.View.Module.IEC103.TLV.Elements
{
    /// <summary>
    /// Implements an TLV element for IEC103S30DisturbanceRecordsFolder element.
    /// </summary>
    public class IEC103S30DisturbanceRecordsFolderTLVElement : FileFolderTLVElement
    {
        #region Constructor

        public IEC103S30DisturbanceRecordsFolderTLVElement(AbstractFileFolderProxy el) : base(el)
        {
        }

        #endregion

        #region Properties

        /// <summary>
        /// 110 sits between the S30 files folder at 100 and the inner disturbance records folder at
        /// 120.
        /// </summary>
        public override int SortIndex
        {
            get { return 110; }
        }
        #endregion Properties

        #region Overrided image & icon indexes
        /// <summary>
        /// This is the same constant pair the log folder node uses, so the icon does not depend on
        /// the folder's state.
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
