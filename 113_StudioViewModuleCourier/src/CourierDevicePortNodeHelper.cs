using System.Globalization;

using Studio.Data.Driver.Courier;
using Studio.Data.Model;

using Studio.Infrastructure;
using Studio.Logger;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using Studio.View.Module.Courier.TLV.Elements;
using Studio.Common;
using Studio.Security;

namespace Studio.View.Module.Courier
{
    ///<summary>
    /// Class helper of node device port for Courier
    ///</summary>
    ///<remarks>
    /// Responsabilities:
    /// - Provide specific comportment to the corresponding node in the Explorer Tree
    ///
    /// Collaborations:
    /// -Studio.View.Library.ExplorerTree: Contains the node
    /// -Studio.View.Module.General.NodeHelper.AbstractDevicePortNodeHelper: Inherits of this class
    /// -Studio.Data.Model: Use methods and property of this class
    /// -Studio.Data.Driver.Courier: Data Layer for Courier
    ///</remarks>
    public class CourierDevicePortNodeHelper : AbstractDevicePortNodeHelper
    {
        #region Properties

        /// <summary>
        /// Gets the compatible type of the node
        /// </summary>
        public override string CompatibleType
        {
            get
            {
                // Appends a literal 1 to the base compatible type, formatted with the invariant
                // culture.
                return string.Format(CultureInfo.InvariantCulture, "{0},1", base.CompatibleType);
            }
        }

        #endregion Properties

        #region Node methods

        /// <see cref="Studio.View.Module.General.NodeHelper.AbstractDevicePortNodeHelper.CreateTLVElement"/>
        public override TLVElement CreateTLVElement(IElement element)
        {
            // Elements whose proxy is not a CourierDevicePortProxy return null.
            if (DataFacade.CreateProxy(element) is CourierDevicePortProxy proxy)
            {
                // The port node is created hidden, yet it still gets this helper's menu and
                // toolbar.
                CourierDevicePortTLVElement devicePortTLVElement = new CourierDevicePortTLVElement(proxy)
                {
                    IsHidden = true,
                    Menu = NodeContextMenu,
                    Toolbar = NodeToolStrip
                };
                devicePortTLVElement.Refresh();
                return devicePortTLVElement;
            }
            return null;
        }
        #endregion Node methods
    }
}
