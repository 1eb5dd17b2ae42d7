/*
 * Explorer tree node for the IEC 61850 Ed2 folder, with sort rank 65 next to the Ed1 folder's 60.
 * Refresh resolves the owning DataDevice, hides the node when the device-kind check fails, and
 * otherwise grays the text when the IEC61850ED2 file folder is disabled. The icon getters repeat
 * the device lookup and the enable check on each call to choose plain or grey folder icons, and
 * they share no state with Refresh.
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
    /// <summary>
    /// Explorer node for the IEC 61850 Ed2 folder. It is hidden for non-CALVITEC devices and greyed out
    /// when the device has this folder disabled.
    /// </summary>
    public class IEC103IEC61850Ed2FolderTLVElement : IEC61850Ed2FolderTLVElement
    {
        #region Constructor

        public IEC103IEC61850Ed2FolderTLVElement(AbstractFileFolderProxy el) : base(el)
        {
        }

        #endregion

        #region Properties

        public override int SortIndex
        {
            get { return 65; }
        }

        #endregion Properties

        #region Methods

        public override void Refresh()
        {
            base.Refresh();

            IElementProxy parentProxy = this.Data;
            if (parentProxy != null)
            {
                DataDevice dataDevice = parentProxy.Data.GetFirstParentByType<DataDevice>();
                // Black is set before both checks, so a hidden node also ends up with black text
                // and a folder that is enabled again drops its gray.
                this.ForeColor = Color.Black;

                if (dataDevice != null && !dataDevice.IsCalvitecDevice)
                {
                    // Returning here skips the enable check, so a hidden node is never grayed by
                    // this method.
                    this.IsHidden = true;
                    return;

                }

                // Reached only for devices that pass the kind check, or when no owning device
                // exists, in which case the text stays black.
                if (dataDevice != null && !dataDevice.CheckIfFileFolderIsEnabled(FileFolderEnum.IEC61850ED2))
                {
                    ForeColor = Color.Gray;
                }
            }
        }

        #endregion

        #region Overrided image & icon indexes

        /// <summary>
        /// The icon follows only the enable flag, not IsCalvitecDevice; hidden nodes are not drawn
        /// anyway.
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

                    if (dataDevice != null && !dataDevice.CheckIfFileFolderIsEnabled(FileFolderEnum.IEC61850ED2))
                    {
                        indexIcon = AmosGuiIconIndex.Amos_Gui_Icon_FolderGrey;
                    }
                }

                return indexIcon;
            }
        }

        /// <summary>
        /// Mirrors IndexIcon with the open-folder indexes: plain open when the folder is enabled or
        /// no device is found, open grey when the device reports IEC61850ED2 disabled, and the base
        /// value only when Data is null.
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

                    if (dataDevice != null && !dataDevice.CheckIfFileFolderIsEnabled(FileFolderEnum.IEC61850ED2))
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
