/*
 * Maps menu-text folders to MenuFolderTLVElement nodes and adds no toolbar or menu items of its
 * own.
 */
using System;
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
using Studio.Security;

namespace Studio.View.Module.General.NodeHelper
{
    /// <summary>
    /// Defines a helper to manage GUI element(s).
    /// </summary>
    public class MenuTextFolderNodeHelper : AbstractExFileFolderNodeHelper
    {
        #region Getters / Setters

        public override String CompatibleType
        {
            get
            {
                // The base compatibility string gains a comma and the integer of
                // FileFolderEnum.Menu, formatted with InvariantCulture.
                return String.Format(CultureInfo.InvariantCulture, "{0},{1}", base.CompatibleType, (int)FileFolderEnum.Menu);
            }
        }

        #endregion

        #region TLVElement

        /// <see cref="Studio.View.Module.General.TLV.AbstractNodeHelper.CreateTLVElement"/>
        public override TLVElement CreateTLVElement(IElement element)
        {
            // A created proxy of any other type makes the as-cast null, and the method returns
            // null. Otherwise the new element shares this helper's context menu and toolbar and is
            // refreshed before it is returned.
            MenuTextFolderProxy proxy = DataFacade.CreateProxy(element) as MenuTextFolderProxy;
            if (proxy != null)
            {
                MenuFolderTLVElement folder = new MenuFolderTLVElement(proxy) { Menu = base.NodeContextMenu, Toolbar = base.NodeToolStrip };
                folder.Refresh();
                return folder;
            }
            return null;
        }

        #endregion             
    }
}
