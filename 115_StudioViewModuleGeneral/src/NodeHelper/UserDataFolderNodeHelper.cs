/*
 * Serves user data folder nodes: matches elements by a formatted type key, wraps a matching
 * element's proxy in a TLV element carrying the node's menu and toolbar, and shows safe-repository
 * menu items based on the selected folder's device.
 */
using System.Globalization;
using Studio.View.Library;
using Studio.View.Module.Document;
using Studio.View.Module.General.TLV;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Module.General.TLV.Elements.FileFolder;

namespace Studio.View.Module.General.NodeHelper
{
    public class UserDataFolderNodeHelper : AbstractEditableNodeWithUserDataFolderHelper
    {
        #region Implementation of INodeHelper

        public override string CompatibleType
        {
            // Uses the invariant culture so the key never varies with the user's locale.
            get { return string.Format(CultureInfo.InvariantCulture, "{0},{1}", typeof(DataFileFolder), 21); }
        }

        /// <summary>
        /// Factory method that creates the TLV element for the given element.
        /// </summary>
        /// <param name="element">a <see cref="IElement"/> object.</param>
        /// <returns>A custom TLV element corresponding to the given element.</returns>
        public override TLVElement CreateTLVElement(IElement element)
        {
            // The as-cast yields null for any other proxy type, and the method then returns null
            // instead of throwing.
            UserDataFolderProxy proxy = DataFacade.CreateProxy(element) as UserDataFolderProxy;
            if (proxy != null)
            {
                var fileFolder = new UserDataFolderTLVElement(proxy) { Menu = NodeContextMenu, Toolbar = NodeToolStrip };
                fileFolder.Refresh();
                return fileFolder;
            }

            return null;
        }

        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            base.OnSelectionChanged(proxy);
            // With no parent device, both safe-repository items keep their previous availability.
            var device = proxy.Data.GetFirstParentByType<DataDevice>();
            if (device != null)
            {
                var safeRepositoryAvailable = Studio.Settings.Properties.Settings.Default.SafeRepositoryEnabled;
                // For example, with the setting enabled and an S30 device, the item and its
                // separator are both hidden.
                mSafeRepositoryAddTSMI.Available = safeRepositoryAvailable && !device.IsS30Device;
                mSafeRepositorySeparator.Available = safeRepositoryAvailable && !device.IsS30Device;
            }
        }

        protected override void BuildToolBar()
        {            
            base.BuildToolBar();
        }

        #endregion Implementation of INodeHelper
    }
}
