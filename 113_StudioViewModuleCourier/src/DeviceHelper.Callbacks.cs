using Studio.Data.Driver.Courier;
using Studio.Data.Library.Device;
using Studio.View.Module.Courier.TLV.Elements;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;


namespace Studio.View.Module.Courier
{
    /// <summary>
    /// Class helper of Courier Device node
    /// </summary>
    /// <remarks>
    /// Responsabilities:
    /// - Provide specific comportment to the corresponding node in the Explorer Tree
    ///
    /// Collaborations:
    /// -Studio.View.Library.ExplorerTree: Contains the node
    /// -Studio.View.Module.General.NodeHelper.AbstractDeviceNodeHelper: Inherits of this class
    /// -Studio.Connection: Connection related methods
    /// -Studio.Data.Driver.Courier: Data Layer for Courier
    /// </remarks>
    public partial class CourierDeviceNodeHelper : AbstractDeviceNodeHelper
    {
        #region Methods

        /// <summary>
        /// Builds the tree element for a Courier device. It returns null when the proxy is not an
        /// IDeviceProxy, so callers must handle null.
        /// </summary>
        public override TLVElement CreateTLVElement(Data.Model.IElement element)
        {
            if (DataFacade.CreateProxy(element) is IDeviceProxy proxy)
            {
                // The device node shares this helper's context menu and toolbar.
                CourierDeviceTLVElement deviceTLVElement = new CourierDeviceTLVElement(proxy)
                {
                    Menu = NodeContextMenu,
                    Toolbar = NodeToolStrip,
                };
                deviceTLVElement.Refresh();
                return deviceTLVElement;
            }
            return null;
        }
        
        #endregion Methods
    }
}
