/*
 * Explorer tree node for the S30 daily logs folder that keeps the generic file-folder display and
 * only sets its sort rank.
 */
using System.Windows.Forms;

using Studio.Data.Library;
using Studio.Data.Driver.Iec103;

using Studio.Data.Model.Interface;
using Studio.Data.Model.Configuration;
using Studio.Data.Model;

using Studio.View.Library;
using Studio.Settings.Properties;

using Studio.View.Module.IEC103.Workers;
using Studio.View.Module.General.TLV.Elements.FileFolder;

namespace Studio.View.Module.IEC103.TLV.Elements
{
    /// <summary>
    /// Implements an TLV element for IEC103S30DailyLogsFolder element.
    /// </summary>
    public class IEC103S30DailyLogsFolderTLVElement : FileFolderTLVElement
    {
        #region Constructor

        public IEC103S30DailyLogsFolderTLVElement(AbstractFileFolderProxy el) : base(el)
        {
        }

        #endregion

        #region Properties
        /// <summary>
        /// Rank 130 puts it among the other S30 folder nodes, which use ranks from 100 through 140.
        /// </summary>
        public override int SortIndex
        {
            get { return 130; }
        }
        #endregion Properties
    }
}
