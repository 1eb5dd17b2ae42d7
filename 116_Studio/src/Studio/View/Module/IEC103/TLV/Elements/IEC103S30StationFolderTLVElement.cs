/*
 * Explorer tree node for an S30 station folder. Refresh builds the label from the DataFileFolder
 * behind the node and adds a localized prefix when the explorer setting for predecessors is on.
 * The icon getter picks a plain or grey folder icon from the folder's IsActive flag.
 */
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Settings;

using Studio.View.Library;
using Studio.Data.Library;
using Studio.Data.Facade;
using  Studio.Data.Facade.Workers;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

using Studio.Settings.Properties;

using Studio.View.Module.IEC103.Workers;
using Studio.View.Module.General.TLV.Elements.FileFolder;

namespace Studio.View.Module.IEC103.TLV.Elements
{
    using Settings = Studio.Settings.Properties.Settings;

    public class IEC103S30StationFolderTLVElement : FileFolderTLVElement
    {
        #region Constructor

        public IEC103S30StationFolderTLVElement(AbstractFileFolderProxy el) : base(el)
        {
        }

        #endregion

        #region StationManagementTLV

        protected override string GetPredecessor()
        {
            return LanguageResources.GetString("Station");
        }

        /// <summary>
        /// With the setting on and a non-empty prefix, Text becomes the prefix plus the bracketed
        /// folder name, and Name takes folder.Name. For example, prefix 'Station' and FolderName
        /// 'Bay1' give 'Station [Bay1]'. Otherwise both Name and Text are FolderName.
        /// </summary>
        public override void Refresh()
        {
            base.Refresh();

            if (this.Data != null)
            {
                DataFileFolder folder = this.Data.Data as DataFileFolder;
                if (folder != null)
                {
                    if (Settings.Default.ExplorerItemShowPredecessor)
                    {
                        if (!string.IsNullOrEmpty(GetPredecessor()))
                        {
                            // Invariant culture keeps the format fixed; GetPredecessor is called
                            // twice, once for the check and once for the text.
                            this.Text = string.Format(System.Globalization.CultureInfo.InvariantCulture, "{0} [{1}]", GetPredecessor(), folder.FolderName);
                            this.Name = folder.Name;
                            return;
                        }
                    }

                    this.Name = folder.FolderName;
                    this.Text = this.Name;
                }
            }
        }

        public override int SortIndex
        {
            get { return 100; }
        }

        #endregion

        #region OverridedIcons

        /// <summary>
        /// The getter also sets ForeColor, gray for an inactive folder and black otherwise, so the
        /// text color follows IsActive whenever the icon is read. With no DataFileFolder behind the
        /// node, the icon and the color stay as they were.
        /// </summary>
        public override int IndexIcon
        {
            get
            {
                int indexIcon = base.IndexIcon;

                if (this.Data != null)
                {
                    DataFileFolder folder = this.Data.Data as DataFileFolder;
                    if (folder != null)
                    {
                        if (folder.IsActive==false)
                        {
                            ForeColor = System.Drawing.Color.Gray;
                            indexIcon = AmosGuiIconIndex.Amos_Gui_Icon_FolderGrey;
                        }
                        else
                        {
                            ForeColor = System.Drawing.Color.Black;
                            indexIcon = AmosGuiIconIndex.Amos_Gui_Icon_FolderClosed;
                        }
                    }
                }

                return indexIcon;
            }
        }

        #endregion
    }
}
