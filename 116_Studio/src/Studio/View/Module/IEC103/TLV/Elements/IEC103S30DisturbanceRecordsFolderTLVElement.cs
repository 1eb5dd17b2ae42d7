using System.Windows.Forms;

using Studio.Data.Library;
using Studio.View.Library.TLV;
using Studio.View.Library.DataGridViewer;
using Studio.Data.Library.Device;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Enums;

using Studio.View.Module.IEC103.Resources;
using Studio.View.Module.General.TLV.Elements.FileFolder;
using Studio.View.Module.General.TLV.Menus;
using Studio.View.Library;
using Studio.Data.Facade.Workers;
using Studio.View.Module.IEC103.Workers;
using Studio.Settings.Properties;
using Studio.Data.Facade;
using Studio.Data.Model.XmlTools.OldFormat;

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

        public override int SortIndex
        {
            get { return 110; }
        }
        #endregion Properties

        #region Overrided image & icon indexes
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
