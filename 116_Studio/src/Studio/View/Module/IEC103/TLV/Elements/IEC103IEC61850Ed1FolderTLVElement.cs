/*
 * Explorer tree node for the IEC 61850 Ed1 folder under an IEC 103 device. Refresh and both icon
 * getters each walk from the node's data up to the owning DataDevice and ask whether the
 * IEC61850ED1 file folder is enabled. When it is not, the text turns gray and the grey closed or
 * open folder icons are used. The getters work the answer out again on every call, so they stay in
 * step with Refresh without sharing any state.
 */
using System.Drawing;
using System.Windows.Forms;
using Studio.Settings;

using Studio.View.Library;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Data.Facade.Workers;
using Studio.Data.Facade;

using Studio.View.Module.IEC103.Workers;
using Studio.View.Module.General.TLV.Elements.FileFolder;

namespace Studio.View.Module.IEC103.TLV.Elements
{
    public class IEC103IEC61850Ed1FolderTLVElement : IEC61850FolderTLVElement
    {
        #region Constructor

        public IEC103IEC61850Ed1FolderTLVElement(AbstractFileFolderProxy el) : base(el)
        {
        }

        #endregion

        #region Properties

        public override int SortIndex
        {
            get { return 60; }
        }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Color is reset to black on every refresh before the check, so a folder that is enabled
        /// again loses its gray text; when no owning device is found it stays black.
        /// </summary>
        public override void Refresh()
        {
            base.Refresh();

            IElementProxy parentProxy = this.Data;
            if (parentProxy != null)
            {
                DataDevice dataDevice = parentProxy.Data.GetFirstParentByType<DataDevice>();
                this.ForeColor = Color.Black;

                if (dataDevice != null && !dataDevice.CheckIfFileFolderIsEnabled(FileFolderEnum.IEC61850ED1))
                {
                    ForeColor = Color.Gray;
                }
            }
        }

        #endregion

        #region Overrided image & icon indexes

        /// <summary>
        /// When Data is set, the base icon is replaced by the closed-folder index even if no owning
        /// device is found; the base value survives only when Data is null.
        /// </summary>
        public override int IndexIcon
        {
            get
            {
                int indexIcon = base.IndexIcon;

                IElementProxy parentProxy = this.Data;
                if (parentProxy != null)
                {
                    DataDevice dataDevice = parentProxy.Data.GetFirstParentByType<DataDevice>();

                    indexIcon = AmosGuiIconIndex.Amos_Gui_Icon_FolderClosed;

                    if (dataDevice != null && !dataDevice.CheckIfFileFolderIsEnabled(FileFolderEnum.IEC61850ED1))
                    {
                        indexIcon = AmosGuiIconIndex.Amos_Gui_Icon_FolderGrey;
                    }
                }

                return indexIcon;
            }
        }

        /// <summary>
        /// Same rule as IndexIcon with the open-folder indexes: plain open when the folder is
        /// enabled or no device is found, open grey when the device reports IEC61850ED1 disabled.
        /// </summary>
        public override int IndexExpandedIcon
        {
            get
            {
                int indexExpandedIcon = base.IndexExpandedIcon;

                IElementProxy parentProxy = this.Data;
                if (parentProxy != null)
                {
                    DataDevice dataDevice = parentProxy.Data.GetFirstParentByType<DataDevice>();

                    indexExpandedIcon = AmosGuiIconIndex.Amos_Gui_Icon_FolderOpen;

                    if (dataDevice != null && !dataDevice.CheckIfFileFolderIsEnabled(FileFolderEnum.IEC61850ED1))
                    {
                        indexExpandedIcon = AmosGuiIconIndex.Amos_Gui_Icon_FolderOpenGrey;
                    }
                }

                return indexExpandedIcon;
            }
        }

        #endregion
    }
}
