/*
 * Configures the node for the S30 disturbance records folder on top of the shared file folder
 * helper. Matching elements become TLV elements bound to this helper's context menu and toolbar. A
 * Manage Stations entry is added to both and tied to the "@S30ManageStations" command.
 * BulidContextMenu and BuildToolBar create the item fields that OnChangeLanguage,
 * OnSelectionChanged and Dispose later use, so those builders must run first. On each selection
 * the file add and paste items are hidden and Manage Stations is shown.
 */
#region Namespace(s)

using System.Globalization;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Driver.Iec103;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Infrastructure;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using Studio.View.Module.IEC103.Properties;
using Studio.View.Module.IEC103.TLV.Elements;

#endregion

namespace Studio.View.Module.IEC103
{
    public class IEC103S30DisturbanceRecordsNodeHelper : AbstractExFileFolderNodeHelper
    {
        #region Implementation of IRecentElementNodeHelper

        /// <summary>
        /// Appends 16 and 3 to the base type string with invariant formatting, so a base of "P"
        /// gives "P,16,3" whatever the current culture is.
        /// </summary>
        public override string CompatibleType => string.Format(CultureInfo.InvariantCulture, "{0},{1},{2}", base.CompatibleType, 16, 3);

        public override TLVElement CreateTLVElement(IElement element)
        {
            // When the facade returns any other proxy type the cast gives null and the method
            // returns null below.
            var proxy = DataFacade.CreateProxy(element) as Iec103S30DisturbanceRecordsFolderProxy;

            if (proxy != null)
            {
                var tlvElement = new IEC103S30DisturbanceRecordsFolderTLVElement(proxy)
                {
                    Menu = NodeContextMenu,
                    Toolbar = NodeToolStrip
                };

                tlvElement.Refresh();

                return tlvElement;
            }

            return null;
        }

        #endregion

        /// <summary>
        /// These stay null until BulidContextMenu and BuildToolBar have run, so the later handlers
        /// that touch them depend on that order.
        /// </summary>
        protected ToolStripMenuItem mManageStationsTSMI;
        protected ToolStripSeparator mManageStationsSeparatorTSMI;
        protected ToolStripButton mManageStationsTSB;


        protected override void Dispose(bool disposing)
        {
            // The finally block makes base disposal run even if the command lookup or the invoker
            // removal throws.
            try
            {
                if (disposing)
                {
                    CommandManager.GetCommand("ReadDataModelIec103").InvokerRemove(mManageStationsTSMI);
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        protected override void BulidContextMenu()
        {
            base.BulidContextMenu();

            mManageStationsTSMI = new ToolStripMenuItem();
            mManageStationsSeparatorTSMI = new ToolStripSeparator();

            // Both items are positioned against mExploreTSMI in this call order: the menu item
            // first, then its separator.
            InsertItemIntoContextMenu(mExploreTSMI, mManageStationsTSMI);
            InsertItemIntoContextMenu(mExploreTSMI, mManageStationsSeparatorTSMI);

            mManageStationsTSMI.Name = "mManageStationsTSMI";
            // The menu caption gets a trailing ellipsis, while the toolbar button below uses the
            // bare string.
            mManageStationsTSMI.Text = string.Concat(LanguageResources.GetString("ManageStations"), @"...");
            mManageStationsTSMI.Image = Resources.NewFolderHS;

            // Command
            CommandManager.GetCommand("@S30ManageStations").InvokerAdd(mManageStationsTSMI);
        }

        protected override void BuildToolBar()
        {
            base.BuildToolBar();

            mManageStationsTSB = new ToolStripButton();
            mManageStationsTSB.Name = "mManageStationsTSB";
            mManageStationsTSB.Text = LanguageResources.GetString("ManageStations");
            mManageStationsTSB.Image = Resources.NewFolderHS;
            // Only the image is drawn on the button, not its text.
            mManageStationsTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            InsertItemsIntoToolBar(new ToolStripItem[]
            {
                mManageStationsTSB
            });

            // The button joins the same command as the menu item, so both invoke one command.
            CommandManager.GetCommand("@S30ManageStations").InvokerAdd(mManageStationsTSB);
        }

        protected override void OnChangeLanguage()
        {
            base.OnChangeLanguage();

            // Re-reads both captions after a language switch and keeps the ellipsis on the menu
            // item only.
            mManageStationsTSMI.Text = string.Concat(LanguageResources.GetString("ManageStations"), @"...");
            mManageStationsTSB.Text = LanguageResources.GetString("ManageStations");
        }



        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            base.OnSelectionChanged(proxy);

            // Contextmenu
            mAddNewFileTSMI.Available = false;
            // This runs after base, so these fixed values replace the base visibility for the add
            // and paste items regardless of which proxy was selected.
            mAddNewFileTSB.Available = false;
            mAddExistingFileTSMI.Available = false;
            mAddExistingFileTSB.Available = false;
            mAddExistingSeparatorTSMI.Available = false;
            mAddExistingSeparatorTSB.Available = false;
            mPasteTSMI.Available = false;
            mPasteTSB.Available = false;
            mPasteTSMIS.Available = false;
            mPasteTSBS.Available = false;
            mManageStationsTSMI.Available = true;
            mManageStationsTSMI.Enabled = true;
            mManageStationsTSB.Available = true;
        }
    }
}
