/*
 * Defines a base folder tree element and subclasses for specific folder kinds that differ in sort
 * index and icons, and for some in text colour or label. The base element labels the folder with
 * its Name looked up through LanguageResources, uses open and closed folder icons, and has no
 * predecessor. Sort indices run from 10 for settings to 100 for user data, with 50 as the base
 * value. The IEC61850 and IEC61850Ed2 folders turn gray in text and icon when their DataDevice
 * parent has that folder type disabled. The user data folder shows its raw Name, optionally after
 * a predecessor.
 */
using System.Drawing;
using System.Globalization;
using System.Text;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Security;
using Studio.MsgBox;
using Studio.Settings;
using Studio.View.Module.General.Properties;
using Studio.View.Module.Security;

namespace Studio.View.Module.General.TLV.Elements.FileFolder
{
    /// <summary>
    /// Sort index 16, one above the mimic folder's 15.
    /// </summary>
    public class EProLogicFolderTLVElement : FileFolderTLVElement
    {
        public EProLogicFolderTLVElement(AbstractFileFolderProxy el)
            : base(el)
        {
        }

        public override int SortIndex
        {
            get
            {
                return 16;
            }
        }
    }

    public class EProMimicFolderTLVElement : FileFolderTLVElement
    {
        public EProMimicFolderTLVElement(AbstractFileFolderProxy el)
            : base(el)
        {
        }

        public override int SortIndex
        {
            get
            {
                return 15;
            }
        }
    }

    /// <summary>
    /// Disturbance, event and readout folders share the same up/download icon pair and differ only
    /// in sort index: 90, 80 and 70.
    /// </summary>
    public class DisturbancesFolderTLVElement : FileFolderTLVElement
    {
        public DisturbancesFolderTLVElement(AbstractFileFolderProxy el)
            : base(el)
        {
        }

        /// <summary>
        /// The expanded state uses UpDownlaodFolder and the collapsed state uses UpDownlaodFolder1.
        /// </summary>
        public override int IndexExpandedIcon
        {
            get
            {
                return AmosGuiIconIndex.Amos_Gui_Icon_UpDownlaodFolder;
            }
        }

        public override int IndexIcon
        {
            get
            {
                return AmosGuiIconIndex.Amos_Gui_Icon_UpDownlaodFolder1;
            }
        }

        public override int SortIndex
        {
            get
            {
                return 90;
            }
        }
    }

    public class EventsFolderTLVElement : FileFolderTLVElement
    {
        public EventsFolderTLVElement(AbstractFileFolderProxy el)
            : base(el)
        {
        }

        public override int IndexExpandedIcon
        {
            get
            {
                return AmosGuiIconIndex.Amos_Gui_Icon_UpDownlaodFolder;
            }
        }

        public override int IndexIcon
        {
            get
            {
                return AmosGuiIconIndex.Amos_Gui_Icon_UpDownlaodFolder1;
            }
        }

        public override int SortIndex
        {
            get
            {
                return 80;
            }
        }
    }

    /// <summary>
    /// Folder element used directly or as the base of the specialised folders; its Refresh, icons
    /// and sort index apply unless a subclass overrides them.
    /// </summary>
    public class FileFolderTLVElement : TLVElement
    {
        /// <summary>
        /// Constructor is responsible for creating the data file folder tlv element.
        /// </summary>
        /// <param name="el"></param>
        public FileFolderTLVElement(AbstractFileFolderProxy el)
            : base(el)
        { }

        #region Public Properties

        /// <summary>
        /// refresh
        /// </summary>
        public override void Refresh()
        {
            base.Refresh();
            // Overwrites the text set by base.Refresh with the Name used as a resource key. The
            // tooltip likewise becomes the data's Description used as a key.
            Text = LanguageResources.GetString(Name);
            ToolTip = LanguageResources.GetString(Data.Data.Description);
        }

        /// <summary>
        /// get_Predessesor
        /// </summary>
        /// <returns></returns>
        protected override string GetPredecessor()
        {
            // Folders have no predecessor text; UserDataFolderTLVElement overrides this and checks
            // for empty before using it.
            return string.Empty;
        }

        public override int IndexExpandedIcon
        {
            get
            {
                return AmosGuiIconIndex.Amos_Gui_Icon_FolderOpen;
            }
        }
        
        public override int IndexIcon
        {
            get
            {
                return AmosGuiIconIndex.Amos_Gui_Icon_FolderClosed;
            }
        }

        /// <summary>
        /// Virtual rank value that each folder kind can override; plain folders and
        /// MenuFolderTLVElement return 50.
        /// </summary>
        public virtual int SortIndex 
        {
            get
            {
                return 50;
            }
        }

        #endregion//Public Properties
    }

   
    
    /// <summary>
    /// Folder for the IEC61850Ed2 folder type with sort index 65, against 60 for
    /// IEC61850FolderTLVElement; it mirrors that class but tests the IEC61850Ed2 folder type.
    /// </summary>
    public class IEC61850Ed2FolderTLVElement : FileFolderTLVElement
    {
        /// <summary>
        /// Constructor is responsible for creating a folder that will contain SCD files.
        /// This folder inherits from the parent folder FileFolder data element.
        /// </summary>
        /// <param name="el"></param>
        public IEC61850Ed2FolderTLVElement(AbstractFileFolderProxy el)
            : base(el)
        { }

        #region Public Properties

        public override int SortIndex
        {
            get
            {
                return 65;
            }
        }

        /// <summary>
        /// refresh
        /// </summary>
        public override void Refresh()
        {
            base.Refresh();

            // With no proxy, Refresh leaves the colour from base.Refresh untouched.
            IElementProxy el = this.Data;

            if (el != null)
            {

                DataDevice dataDevice = el.Data.GetFirstParentByType<DataDevice>();

                // Reset to black before the check, so a gray folder turns black again on the next
                // refresh once the device enables it; with no device parent the text stays black.
                this.ForeColor = Color.Black;

                if (dataDevice != null)
                {
                    
                    //Grey the text color if the folder have been hided in the device template page.
                    if (dataDevice.CheckIfFileFolderIsEnabled(FileFolderEnum.IEC61850Ed2) == false)
                    {

                        this.ForeColor = Color.Gray;

                    }
                }
            }
        }

        public override int IndexIcon
        {
            get
            {
                // Starts from the base closed-folder icon and swaps to FolderGrey only when a
                // DataDevice parent exists and has IEC61850Ed2 disabled.
                int iIndex = base.IndexIcon;
                IElementProxy el = this.Data;

                if (el != null)
                {
                    DataDevice dataDevice = el.Data.GetFirstParentByType<DataDevice>();

                    

                    if (dataDevice != null)
                    {
                        //Change icon if the folder have been hided in the device template page.
                        if (dataDevice.CheckIfFileFolderIsEnabled(FileFolderEnum.IEC61850Ed2) == false)
                        {

                            iIndex = AmosGuiIconIndex.Amos_Gui_Icon_FolderGrey;
                        }

                    }
                }

                return iIndex;
            }
        }

        public override int IndexExpandedIcon
        {
            get
            {
                // Same test as IndexIcon, mapping the open-folder icon to FolderOpenGrey so both
                // states show the disabled look.
                int iIndex = base.IndexExpandedIcon;

                IElementProxy el = this.Data;

                if (el != null)
                {
                    DataDevice dataDevice = el.Data.GetFirstParentByType<DataDevice>();

                    if (dataDevice != null)
                    {

                        //Change icon if the folder have been hided in the device template page.
                        if (dataDevice.CheckIfFileFolderIsEnabled(FileFolderEnum.IEC61850Ed2) == false)
                        {

                            iIndex = AmosGuiIconIndex.Amos_Gui_Icon_FolderOpenGrey;
                        }

                    }
                }

                return iIndex;
            }
        }

        #endregion
    }

    /// <summary>
    /// Same logic as the IEC61850Ed2 folder, tested against the IEC61850 folder type, with sort
    /// index 60.
    /// </summary>
    public class IEC61850FolderTLVElement : FileFolderTLVElement
    {
        /// <summary>
        /// Constructor is responsible for creating a folder that will contain SCD files.
        /// This folder inherits from the parent folder FileFolder data element.
        /// </summary>
        /// <param name="el"></param>
        public IEC61850FolderTLVElement(AbstractFileFolderProxy el)
            : base(el)
        { }

        #region Public Properties

        public override int SortIndex
        {
            get
            {
                return 60;
            }
        }
        /// <summary>
        /// refresh
        /// </summary>
        public override void Refresh()
        {
            base.Refresh();

            IElementProxy el = this.Data;

            if (el != null)
            {

                DataDevice dataDevice = el.Data.GetFirstParentByType<DataDevice>();

                // Black is set first so that the gray below is undone once the device enables the
                // IEC61850 folder again.
                this.ForeColor = Color.Black;

                if (dataDevice != null )
                {
                 

                    //Grey the text color if the folder have been hided in the device template page.
                    if (dataDevice.CheckIfFileFolderIsEnabled(FileFolderEnum.IEC61850) == false)
                    {

                        this.ForeColor = Color.Gray;

                    }
                }
            }
        }

        public override int IndexIcon
        {
            get
            {
                // The closed icon stays FolderClosed unless the device has IEC61850 disabled, in
                // which case it becomes FolderGrey; the expanded getter does the same with
                // FolderOpen and FolderOpenGrey.
                int iIndex = base.IndexIcon;
                IElementProxy el = this.Data;

                if (el != null)
                {
                    DataDevice dataDevice = el.Data.GetFirstParentByType<DataDevice>();

                    if (dataDevice != null )
                    {
                        //Change icon if the folder have been hided in the device template page.
                        if (dataDevice.CheckIfFileFolderIsEnabled(FileFolderEnum.IEC61850) == false)
                        {

                            iIndex = AmosGuiIconIndex.Amos_Gui_Icon_FolderGrey;
                        }

                    }
                }

                return iIndex;
            }
        }

        public override int IndexExpandedIcon
        {
            get
            {
                int iIndex = base.IndexExpandedIcon;

                IElementProxy el = this.Data;

                if (el != null)
                {
                    DataDevice dataDevice = el.Data.GetFirstParentByType<DataDevice>();

                    if (dataDevice != null)
                    {

                        //Change icon if the folder have been hided in the device template page.
                        if (dataDevice.CheckIfFileFolderIsEnabled(FileFolderEnum.IEC61850) == false)
                        {

                            iIndex = AmosGuiIconIndex.Amos_Gui_Icon_FolderOpenGrey;
                        }

                    }
                }

                return iIndex;
            }
        }

        #endregion
    }

    /// <summary>
    /// Returns 50, the same value the base already returns.
    /// </summary>
    internal class MenuFolderTLVElement : FileFolderTLVElement
    {
        /// <summary>
        /// Constructor is responsible for creating the data file folder tlv element.
        /// </summary>
        /// <param name="el"></param>
        public MenuFolderTLVElement(AbstractFileFolderProxy el)
            : base(el)
        { }

        public override int SortIndex
        {
            get
            {
                return 50;
            }
        }
    }

    /// <summary>
    /// Readout folder: the shared up/download icons with sort index 70.
    /// </summary>
    public class ReadoutFolderTLVElement : FileFolderTLVElement
    {
        public ReadoutFolderTLVElement(AbstractFileFolderProxy el)
            : base(el)
        {
        }

        public override int IndexExpandedIcon
        {
            get
            {
                return AmosGuiIconIndex.Amos_Gui_Icon_UpDownlaodFolder;
            }
        }

        public override int IndexIcon
        {
            get
            {
                return AmosGuiIconIndex.Amos_Gui_Icon_UpDownlaodFolder1;
            }
        }

        public override int SortIndex
        {
            get
            {
                return 70;
            }
        }
    }


    /// <summary>
    /// Sort index 10, the lowest of the folder kinds here.
    /// </summary>
    public class SettingsFolderTLVElement : FileFolderTLVElement
    {
        public SettingsFolderTLVElement(AbstractFileFolderProxy el)
            : base(el)
        {
        }

        public override int SortIndex
        {
            get
            {
                return 10;
            }
        }
    }

    /// <summary>
    /// User data folder with its own folder icons and sort index 100, the highest here. Its label
    /// is built from the raw Name instead of a resource lookup.
    /// </summary>
    public class UserDataFolderTLVElement : FileFolderTLVElement
    {
        public UserDataFolderTLVElement(AbstractFileFolderProxy el)
            : base(el)
        {
        }

        /// <summary>
        /// Refresh.
        /// </summary>
        public override void Refresh()
        {
            base.Refresh();

            // Replaces the text from the base refresh. The predecessor is added only when the
            // ExplorerItemShowPredecessor setting is on and the localized string is not empty.
            if (Studio.Settings.Properties.Settings.Default.ExplorerItemShowPredecessor && (string.IsNullOrEmpty(this.GetPredecessor()) == false))
            {
                // Example: with Name "Backup" and the predecessor resolving to "P", the text
                // becomes "P [Backup]".
                Text = string.Format(CultureInfo.InvariantCulture, "{0} [{1}]", this.GetPredecessor(), Name);
            }
            else
            {
                Text = Name;
            }

            // Same tooltip as the base refresh, assigned again after the text is set.
            ToolTip = LanguageResources.GetString(Data.Data.Description);
        }

        protected override string GetPredecessor()
        {
            return LanguageResources.GetString("UserDataFolder");
        }

        public override int IndexExpandedIcon
        {
            get
            {
                return AmosGuiIconIndex.Amos_Gui_Icon_FolderOpenUserDataFolder;
            }
        }

        public override int IndexIcon
        {
            get
            {
                return AmosGuiIconIndex.Amos_Gui_Icon_FolderClosedUserDataFolder;
            }
        }

        public override int SortIndex
        {
            get
            {
                return 100;
            }
        }
    }
}
