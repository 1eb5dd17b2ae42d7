/*
 * Explorer tree node for the S30 files folder that only sets its sort rank.
 */
using System.Windows.Forms;

using Studio.Data.Library;
using Studio.View.Library;
using Studio.Data.Facade;
using Studio.Data.Model.Configuration;

using Studio.View.Module.IEC103.Workers;
using Studio.View.Module.General.TLV.Elements.FileFolder;

namespace Studio.View.Module.IEC103.TLV.Elements
{
    public class IEC103S30FilesFolderTLVElement : FileFolderTLVElement
    {
        #region Constructor

        public IEC103S30FilesFolderTLVElement(AbstractFileFolderProxy el) : base(el)
        {
        }

        #endregion

        #region Properties

        /// <summary>
        /// The S30 station folder node uses the same rank of 100.
        /// </summary>
        public override int SortIndex
        {
            get { return 100; }
        }
        #endregion Properties


    }
}
