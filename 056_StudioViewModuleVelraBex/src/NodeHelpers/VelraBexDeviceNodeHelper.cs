/*
 * Supplies TLV elements for EPro device nodes and trims the commands they offer. CreateTLVElement
 * gets a proxy for the element from DataFacade and builds a DeviceTLVElement that uses this
 * helper's menu and toolstrip. After each selection change the base handler runs, and then the
 * export, send, supervise, extract-all and separator entries are removed from both menu and
 * toolbar.
 */
using Studio.View.Module.General.NodeHelper;
using Studio.Data.Library;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.TLV.Elements.Device;
using System.Globalization;

namespace Studio.View.Module.VelraBex.NodeHelpers
{
    public class VelraBexDeviceNodeHelper : AbstractDeviceNodeHelper
    {
        /// <summary>
        /// Returns null for any element whose proxy is not a device proxy.
        /// </summary>
        public override TLVElement CreateTLVElement(Data.Model.IElement element)
        {
            IElementProxy proxy = DataFacade.CreateProxy(element);
            if (proxy is Data.Library.Device.IDeviceProxy)
            {
                DeviceTLVElement newElt = new DeviceTLVElement((Data.Library.Device.IDeviceProxy)proxy);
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
                // For a base value T the result is "T," followed by the EPro value, formatted with
                // invariant culture.
                return string.Format(CultureInfo.InvariantCulture, "{0},{1}", base.CompatibleType, Data.Model.EProProtocol.EPro);
            }
        }

        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            // Because these assignments follow the base call, the listed entries end up
            // unavailable whatever the base handler set.
            base.OnSelectionChanged(proxy);
            mExportDataModelsTSMI.Available = false;
            mSendTSB.Available = false;
            mSendTSMI.Available = false;
            mSuperviseTSB.Available = false;
            mSuperviseTSMI.Available = false;
            mExtractAllConfigurationsTSMI.Available = false;
            mExtractAllRecordsTSMI.Available = false;
            mSeparatorTSB.Available = false;
            mSeparatorTSMI.Available = false;
        }
    }
}
