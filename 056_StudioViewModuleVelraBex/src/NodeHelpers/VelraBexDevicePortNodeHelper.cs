/*
 * Builds hidden TLV elements for EPro device port nodes and adds the EPro protocol value to the
 * base compatible type. Only EProDevicePortProxy instances are accepted, and they are passed to
 * the element constructor as AbstractDevicePortProxy.
 */
using Studio.View.Module.General.NodeHelper;
using Studio.Data.Library;
using Studio.Data.Library.DevicePort;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.TLV.Elements.DevicePort;
using Studio.View.Module.General.TLV.Elements;
using System.Globalization;

namespace Studio.View.Module.VelraBex.NodeHelpers
{
    class VelraBexDevicePortNodeHelper : AbstractDevicePortNodeHelper
    {
        public override TLVElement CreateTLVElement(Data.Model.IElement element)
        {
            IElementProxy proxy = DataFacade.CreateProxy(element);
            // A proxy of any other type gives null.
            if (proxy is EProDevicePortProxy)
            {
                DevicePortTLVElement newElt = new DevicePortTLVElement((AbstractDevicePortProxy)proxy);
                // Each element made here is marked hidden before Refresh runs.
                newElt.IsHidden = true;
                newElt.Menu = NodeContextMenu;
                newElt.Toolbar = NodeToolStrip;
                newElt.Refresh();
                return newElt;
            }
            return null;
        }

        public override string CompatibleType
        {
            get
            {
                return string.Format(CultureInfo.InvariantCulture, "{0},{1}", base.CompatibleType, Data.Model.EProProtocol.EPro);
            }
        }
    }
}
