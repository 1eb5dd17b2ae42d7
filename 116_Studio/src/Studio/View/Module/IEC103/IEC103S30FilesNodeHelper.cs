/*
 * Sets up the node for the S30 files folder over the shared file folder helper. Matching elements
 * become TLV elements carrying this helper's menu and toolbar. A Read Files entry is added to both
 * and bound to the "@S30ReadFiles" command. The builders create the item fields that the language
 * and selection handlers later update, so they must run before those handlers. Each selection
 * hides the file add and paste items and shows Read Files.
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
    public class IEC103S30FilesNodeHelper : AbstractExFileFolderNodeHelper
    {
        #region Implementation of IRecentElementNodeHelper

        /// <summary>
        /// Gives the base type string followed by ",15,3", formatted invariantly; for example, "P"
        /// becomes "P,15,3".
        /// </summary>
        public override string CompatibleType => string.Format(CultureInfo.InvariantCulture, "{0},{1},{2}", base.CompatibleType, 15, 3);

        public override TLVElement CreateTLVElement(IElement element)
        {
            // Any other proxy type makes the as cast null, and the method then returns null.
            var proxy = DataFacade.CreateProxy(element) as Iec103S30FilesFolderProxy;

            if (proxy != null)
            {
                var tlvElement = new IEC103S30FilesFolderTLVElement(proxy)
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
        /// These stay null until BulidContextMenu and BuildToolBar have created them.
        /// </summary>
        protected ToolStripSeparator mReadFilesTSS;
        protected ToolStripMenuItem mReadFilesTSMI;
        protected ToolStripButton mReadFilesTSB;

        protected override void BulidContextMenu()
        {
            base.BulidContextMenu();

            mReadFilesTSS = new ToolStripSeparator();
            mReadFilesTSMI = new ToolStripMenuItem();

            // The menu item and then its separator are inserted against mExploreTSMI, in this
            // order.
            InsertItemIntoContextMenu(mExploreTSMI, mReadFilesTSMI);
            InsertItemIntoContextMenu(mExploreTSMI, mReadFilesTSS);

            mReadFilesTSMI.Name = "mReadFilesTSMI";
            // The menu caption ends in an ellipsis. The toolbar button's text is plain and, with
            // its image-only display style, is not drawn.
            mReadFilesTSMI.Text = string.Concat(LanguageResources.GetString("ReadFiles"), @"...");
            mReadFilesTSMI.Image = Resources.DownloadHS;

            // Command
            CommandManager.GetCommand("@S30ReadFiles").InvokerAdd(mReadFilesTSMI);
        }

        protected override void BuildToolBar()
        {
            base.BuildToolBar();

            mReadFilesTSB = new ToolStripButton();
            mReadFilesTSB.Name = "mReadFilesTSB";
            mReadFilesTSB.Text = LanguageResources.GetString("ReadFiles");
            mReadFilesTSB.Image = Resources.DownloadHS;
            mReadFilesTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            InsertItemsIntoToolBar(new ToolStripItem[]
            {
                mReadFilesTSB
            });

            // The menu item and the button share this one command.
            CommandManager.GetCommand("@S30ReadFiles").InvokerAdd(mReadFilesTSB);
        }

        protected override void OnChangeLanguage()
        {
            base.OnChangeLanguage();

            // Refreshes the captions after a language change. This depends on the builders having
            // already created both items.
            mReadFilesTSMI.Text = string.Concat(LanguageResources.GetString("ReadFiles"), @"...");
            mReadFilesTSB.Text = LanguageResources.GetString("ReadFiles");
        }

        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            base.OnSelectionChanged(proxy);

            // Contextmenu
            mAddNewFileTSMI.Available = false;
            // This is applied after base, so these values override the base visibility for the add
            // and paste items whatever proxy is selected.
            mAddNewFileTSB.Available = false;
            mAddExistingFileTSMI.Available = false;
            mAddExistingFileTSB.Available = false;
            mAddExistingSeparatorTSMI.Available = false;
            mAddExistingSeparatorTSB.Available = false;
            mPasteTSMI.Available = false;
            mPasteTSB.Available = false;
            mPasteTSMIS.Available = false;
            mPasteTSBS.Available = false;
            mReadFilesTSMI.Available = true;
            mReadFilesTSMI.Enabled = true;
            mReadFilesTSB.Available = true;
        }
    }
}
