/*
 * Supplies the tree-list node behaviour for events folders. It matches elements through
 * CompatibleType, wraps them in an EventsFolderTLVElement, and adds an extract-events toolbar
 * button and context-menu item next to the base items. BuildToolBar and BulidContextMenu must run
 * before OnChangeLanguage or OnSelectionChanged, because both of those read the two fields the
 * builders assign. On each compatible selection the two items are shown only when three things
 * hold: the element is accessible, the bridge is initialized, and the owning device is not a
 * template.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.View.Module.Document;
using Studio.View.Module.General.Properties;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.TLV.Elements.FileFolder;
using Studio.View.Module.Security;
using Studio.Data.Library.Device;
using Studio.Security;

namespace Studio.View.Module.General.NodeHelper
{
	/// <summary>
    /// Defines a helper to manage GUI element(s).
	/// </summary>
	public class EventsFolderNodeHelper : AbstractFileFolderNodeHelper
	{
		#region Attributes

       
        protected ToolStripButton mExtractEventsTSB;

        protected ToolStripMenuItem mExtractEventsTSMI;

		#endregion

		#region Getters / Setters

		/// <summary>
		/// Appends this folder's enum value to the base compatibility string. A base value "B"
		/// gives "B,N", where N is the integer of FileFolderEnum.Events. InvariantCulture keeps the
		/// digits independent of the UI culture.
		/// </summary>
		public override String CompatibleType
		{
			get
			{
                return String.Format(CultureInfo.InvariantCulture, "{0},{1}", base.CompatibleType, (int)FileFolderEnum.Events);
			}
		}

		#endregion

		#region TLVElement

		/// <see cref="Studio.View.Module.General.TLV.AbstractNodeHelper.CreateTLVElement"/>
		public override TLVElement CreateTLVElement(IElement element)
		{
			// The as-cast yields null when the created proxy is not an events folder proxy. The
			// method then returns null, so callers must handle a null element.
			EventsFolderProxy proxy = DataFacade.CreateProxy(element) as EventsFolderProxy;
			if (proxy != null)
			{
				EventsFolderTLVElement folder = new EventsFolderTLVElement(proxy) { Menu = base.NodeContextMenu, Toolbar = base.NodeToolStrip };
				folder.Refresh();
				return folder;
			}
			return null;
		}

		#endregion		

		#region Method(s)

		protected override void BuildToolBar()
		{
			// The base items are built first so that the custom button is inserted into a toolbar
			// that already exists.
			base.BuildToolBar();

            mExtractEventsTSB = new ToolStripButton();

            #region mExtractEventsTSB

            mExtractEventsTSB.Name = "mExtractEventsTSB";
            // OnChangeLanguage repeats this trailing ellipsis. Both places must use the same
            // format, or the text changes shape after a language switch.
            mExtractEventsTSB.Text = String.Format("{0}...", LanguageResources.GetString("ExtractEvents"));
            mExtractEventsTSB.Image = Resources.DownloadHS;
            mExtractEventsTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            #endregion
            
			//Add custom items
            InsertCustomItemsIntoToolBar(new ToolStripItem[] { mExtractEventsTSB });
		}
        
		protected override void BulidContextMenu()
		{
            base.BulidContextMenu();

            mExtractEventsTSMI = new ToolStripMenuItem();

            #region mExtractEventsTSMI

            mExtractEventsTSMI.Name = "mExtractEventsTSMI";
            mExtractEventsTSMI.Text = String.Format("{0}...", LanguageResources.GetString("ExtractEvents"));
            mExtractEventsTSMI.Image = Resources.DownloadHS;

            #endregion
            //Add custom items
            base.InsertCustomItemsIntoContextMenu(new ToolStripItem[] { mExtractEventsTSMI });
		}

        protected override void OnChangeLanguage()
        {
            base.OnChangeLanguage();

            mExtractEventsTSB.Text = String.Format("{0}...", LanguageResources.GetString("ExtractEvents"));
            mExtractEventsTSMI.Text = String.Format("{0}...", LanguageResources.GetString("ExtractEvents"));
        }

		protected override void OnSelectionChanged(IElementProxy proxy)
		{
			base.OnSelectionChanged(proxy);

			// A null or incompatible selection leaves both items' Available state as it was.
			if (proxy != null && base.IsCompatible(proxy.Data))
			{
				bool accessibility = Studio.Security.Tools.IsElementAccessible(proxy.Data);
				bool channelInitialized = IsBridgeInitialized(proxy);

                DataDevice device = proxy.Data.GetFirstParentByType<DataDevice>();
                // A folder with no parent device counts as not a template, so only accessibility
                // and bridge state decide.
                bool bIsTemplate = false;
                if (device != null)
                {
                    bIsTemplate = device.IsTemplate;
                }

                mExtractEventsTSB.Available = (accessibility && channelInitialized && (!bIsTemplate));
                mExtractEventsTSMI.Available = (accessibility && channelInitialized && (!bIsTemplate));
                
			}
		}

		#endregion
    }
}
