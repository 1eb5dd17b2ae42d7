/*
 * Presents a file proxy as a tree element whose label, colour, font, tooltip and icon are
 * recomputed on Refresh and in the icon getters. Refresh uses user settings to pick the long or
 * short name and to decide whether extensions show. It builds the tooltip from the localized type
 * name, the long name and the description. It then greys files whose IEC61850 or IEC61850Ed2
 * folder is disabled on the owning device, and bolds the default file. The same folder-and-device
 * test blocks the default action, and the icon comes from disk existence, read-only state and data
 * type.
 */
using System.Globalization;
using System.Text;
using Studio.Data.Library;
using Studio.Settings;
using Studio.Settings.Properties;
using Melrovex.Globalization;
using Studio.Data.Model;
using Studio.Data.Library.Device;
using Studio.Data.Model.Configuration;

namespace Studio.View.Module.General.TLV.Elements.File
{
    public class FileTLVElement : TLVElement
    {
        //--------------------------------------------------------------------------------------------
        // Construction
        //--------------------------------------------------------------------------------------------

        public FileTLVElement(AbstractFileProxy el)
            : base(el)
        {

        }

        //--------------------------------------------------------------------------------------------
        // Methods
        //--------------------------------------------------------------------------------------------

        protected override string GetPredecessor()
        {
            return LanguageResources.GetString("File"); ;
        }

        public override void Refresh()
        {
            base.Refresh();

            string name = string.Empty;
            // The long name goes into the tooltip whichever name the label shows.
            string longName = FileUtilities.GetLongNameForFile(this.Data as IFileProxy);

            // Navy text marks labels showing long names and black marks those showing the proxy
            // Name; either colour can still be overwritten with gray further down.
            if (Studio.Settings.Properties.Settings.Default.ExplorerDisplayLongFileNames)
            {
                name = longName;

                ForeColor = System.Drawing.Color.Navy;
            }
            else
            {
                name = this.Data.Name;

                ForeColor = System.Drawing.Color.Black;
            }

            if (!Studio.Settings.Properties.Settings.Default.ExplorerDisplayFilesExtensions)
            {
                // Strips the extension from whichever name was chosen; for example "report.cfg"
                // becomes "report".
                name = System.IO.Path.GetFileNameWithoutExtension(name); ;
            }

            Text = name;

            System.Text.StringBuilder toolTip = new System.Text.StringBuilder();

            // The type name is localized before being paired with the long name; a non-empty
            // description adds a second line.
            toolTip.AppendFormat(CultureInfo.InvariantCulture, "{0}: {1}", LanguageResources.GetString(this.Data.TypeName), longName);

            if (!string.IsNullOrEmpty(this.Data.Description))
            {
                toolTip.AppendFormat(CultureInfo.InvariantCulture, "\r\n{0}", this.Data.Description);
            }

            ToolTip = toolTip.ToString();

            // Runs after the Navy or black choice above, so its gray overrides that choice.
            SetGreyedFontColorForDisabledIEC61850File();

            if (this.Data != null)
            {
                DataFile file = this.Data.Data as DataFile;

                if (file != null)
                {
                    // The default file is shown bold; all other files use the default font.
                    NodeFont = (file.IsDefault) ? BoldViewFont : DefaultViewFont;
                }
            }   
        }

        /// <summary>
        /// Turns the text gray when the file's DataFileFolder parent has the IEC61850 or
        /// IEC61850Ed2 type and the DataDevice parent reports that folder type as disabled. If the
        /// proxy, folder or device is missing, the colour is left unchanged.
        /// </summary>
        private void SetGreyedFontColorForDisabledIEC61850File()
        {
            IElementProxy el = this.Data;

            if (el == null)
            {
                return;
            }

            DataFileFolder folderData = el.Data.GetFirstParentByType<DataFileFolder>();

            if (folderData == null)
            {
                return;
            }

            bool bIEC61850  = (folderData.FolderTypeId == (ushort)FileFolderEnum.IEC61850);
            bool bIEC61850Ed2 = (folderData.FolderTypeId == (ushort)FileFolderEnum.IEC61850Ed2);

            DataDevice deviceData = el.Data.GetFirstParentByType<DataDevice>();

            if (deviceData == null)
            {
                return;
            }

            // Each folder type is checked against its own enabled flag on the device. A file in an
            // IEC61850Ed2 folder is greyed only when IEC61850Ed2 is disabled, whatever the state
            // of IEC61850.
            if (((bIEC61850 == true) && (deviceData.CheckIfFileFolderIsEnabled(FileFolderEnum.IEC61850) == false)) ||
                (bIEC61850Ed2 == true) && (deviceData.CheckIfFileFolderIsEnabled(FileFolderEnum.IEC61850Ed2) == false))
            {
                //if this device doesn't have IEC61850  folder in the exand telegram then the SCD file's properties should be grey color.
                ForeColor = System.Drawing.Color.Gray;

            }
        }

        /// <summary>
        /// Starts from the generic file icon. That icon stays when the data is not an
        /// AbstractFileProxy, or when an existing writable file has a data type not listed in the
        /// switch.
        /// </summary>
        public override int IndexIcon
        {
            get
            {
                int id = AmosGuiIconIndex.Amos_Gui_Icon_File;

                AbstractFileProxy file = this.Data as AbstractFileProxy;

                if (file != null)
                {
                    // Missing files get the error icon and read-only files the lock icon before
                    // the data type is considered; for example, a read-only disturbance file shows
                    // the lock, not the disturbance icon.
                    if (file.FileExistOnDisk)
                    {
                        if (file.FileIsReadOnly)
                        {
                            id = AmosGuiIconIndex.Amos_Gui_Icon_FileLock;
                        }
                        else
                        {
                            if ((file.Data != null) && ((file.Data as DataFile) != null))
                            {
                                switch ((file.Data as DataFile).DataFileType)
                                {
                                    case Studio.Data.Model.DataFileType.Disturbance:
                                        id = AmosGuiIconIndex.Amos_Gui_Icon_FileDisturb;
                                        break;

                                    case Studio.Data.Model.DataFileType.EventRecord:
                                        id = AmosGuiIconIndex.Amos_GUI_Icon_FileEvent;
                                        break;
                                        
                                    case Studio.Data.Model.DataFileType.HWAssignment:
                                        id = AmosGuiIconIndex.Amos_Gui_Icon_FileFlash;
                                        break;
                                        
                                    case Studio.Data.Model.DataFileType.IED:
                                        id = AmosGuiIconIndex.Amos_Gui_Icon_FileDevice;
                                        break;
                                        
                                    case Studio.Data.Model.DataFileType.Log:
                                        id = AmosGuiIconIndex.Amos_Gui_Icon_FileReadout;
                                        break;
                                        
                                    case Studio.Data.Model.DataFileType.LogicConfiguration:
                                        id = AmosGuiIconIndex.Amos_Gui_Icon_FileLogic;
                                        break;
                                        
                                    case Studio.Data.Model.DataFileType.MimicConfiguration:
                                        id = AmosGuiIconIndex.Amos_Gui_Icon_FileMimic;
                                        break;
                                        
                                    case Studio.Data.Model.DataFileType.PresetsConfiguration:
                                        id = AmosGuiIconIndex.Amos_Gui_Icon_FileSettings;
                                        break;
                                        
                                    case Studio.Data.Model.DataFileType.SldFile:
                                        id = AmosGuiIconIndex.Amos_Gui_Icon_File_SLD;
                                        break;
                                       case Studio.Data.Model.DataFileType.AuditLog:
                                        id = 7;
                                        break;
                                }
                            }
                        }
                    }
                    else
                    {
                        //The testing supports that may be the ied is selected, but the file don't not exist
                        id = AmosGuiIconIndex.Amos_Gui_Icon_FileError;
                    }
                }

                return id;
            }
        }

        /// <summary>
        /// Expanded and collapsed icons are the same.
        /// </summary>
        public override int IndexExpandedIcon
        {
            get
            {
                return this.IndexIcon;
            }
        }

        /// <summary>
        /// Denies the default action for a file in an IEC61850 or IEC61850Ed2 folder that its
        /// device has disabled, using the same test as the gray colouring. Every other case defers
        /// to the base decision, including a missing proxy, folder or device.
        /// </summary>
        public override bool IsDefaultActionAllowed()
        {
            IElementProxy el = this.Data;

            if (el == null)
            {
                return base.IsDefaultActionAllowed();
            }

            DataFileFolder folderData = el.Data.GetFirstParentByType<DataFileFolder>();

            if (folderData == null)
            {
                return base.IsDefaultActionAllowed();
            }

            bool bIEC61850 = (folderData.FolderTypeId == (ushort)FileFolderEnum.IEC61850);
            bool bIEC61850Ed2 = (folderData.FolderTypeId == (ushort)FileFolderEnum.IEC61850Ed2);

            DataDevice deviceData = el.Data.GetFirstParentByType<DataDevice>();

            if (deviceData == null)
            {
                return base.IsDefaultActionAllowed();
            }

            if (((bIEC61850 == true) && (deviceData.CheckIfFileFolderIsEnabled(FileFolderEnum.IEC61850) == false)) ||
                (bIEC61850Ed2 == true) && (deviceData.CheckIfFileFolderIsEnabled(FileFolderEnum.IEC61850Ed2) == false))
            {

                return false;

            }

            return base.IsDefaultActionAllowed();
        }

        public string SelectedConvertModel { get; set; }
    }
}
