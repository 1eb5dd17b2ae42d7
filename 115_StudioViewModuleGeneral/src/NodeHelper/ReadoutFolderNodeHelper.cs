using System;
using System.Globalization;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.TLV.Elements.FileFolder;

namespace Studio.View.Module.General.NodeHelper
{
    /// <summary>
    /// Defines a helper to manage GUI element(s).
    /// </summary>
    public class ReadoutFolderNodeHelper : AbstractExFileFolderNodeHelper
    {
        #region Constructor(s), Destructor and Releaser

        /// <summary>
        /// Releases unused resources. When overridden in a derived class, releases the unmanaged resources used by the 
        /// derived class and optionally releases the managed resources.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }

        #endregion
        #region Getters / Setters

        public override String CompatibleType
        {
            get
            {
                return String.Format(CultureInfo.InvariantCulture, "{0},{1}", base.CompatibleType, (int)FileFolderEnum.Readout);
            }
        }

        #endregion

        #region TLVElement

        /// <see cref="Studio.View.Module.General.TLV.AbstractNodeHelper.CreateTLVElement"/>
        public override TLVElement CreateTLVElement(IElement element)
        {
            ReadoutFolderProxy proxy = DataFacade.CreateProxy(element) as ReadoutFolderProxy;
            if (proxy != null)
            {
                ReadoutFolderTLVElement folder = new ReadoutFolderTLVElement(proxy) { Menu = base.NodeContextMenu, Toolbar = base.NodeToolStrip };
                folder.Refresh();
                return folder;
            }
            return null;
        }

        #endregion             
    }
}
