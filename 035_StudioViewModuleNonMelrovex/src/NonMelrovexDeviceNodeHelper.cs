/*
 * Supplies the tree-node helper for data devices. It builds the list element that stands for a
 * device proxy and, when such a node is selected, hides the copy, cut, paste, extract and send
 * commands that the base helper offers. The base selection handling runs first, and the hiding
 * then overrides it.
 */
using System.Globalization;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using Studio.Data.Model.Configuration;
using Studio.Data.Library.Device;
using Studio.Security;
using System.Windows.Forms;

namespace Studio.View.Module.NonMelrovex
{
    public class NonMelrovexDeviceNodeHelper : AbstractDeviceNodeHelper
    {
        /// <summary>
        /// Formatted with the invariant culture, so the key is the DataDevice type name plus ",0"
        /// on any machine locale.
        /// </summary>
        public override string CompatibleType => 
            string.Format(CultureInfo.InvariantCulture, "{0},0", typeof(DataDevice).ToString());

        public override TLVElement CreateTLVElement(IElement element)
        {
            // A proxy that is not an IDeviceProxy becomes null here, and the method then returns
            // null rather than an element.
            IDeviceProxy device = DataFacade.CreateProxy(element) as IDeviceProxy;
            if (device != null)
            {
                TLV.Elements.NonMelrovexDeviceTLVElement dev = new TLV.Elements.NonMelrovexDeviceTLVElement(device);
                dev.Menu = this.NodeContextMenu;
                dev.Toolbar = this.NodeToolStrip;
                // Refresh is called only once the menu and toolbar are set, just before the
                // element is handed back.
                dev.Refresh();
                return dev;
            }
            return null;
        }

        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            base.OnSelectionChanged(proxy);
            if (proxy != null && IsCompatible(proxy.Data))
            {
                Tools.IsElementAccessible(proxy.Data);
                mCopyTSB.Available = false;
                mCopyTSMI.Available = false;
                mCutTSB.Available = false;
                mCutTSMI.Available = false;
                mPasteTSB.Available = false;
                mPasteTSBS.Available = false;
                mPasteTSMI.Available = false;
                mPasteTSMIS.Available = false;
                mExtractAllConfigurationsTSMI.Available = false;
                mExtractAllRecordsTSMI.Available = false;
                mExtractTSMI.Available = false;
                mSendTSB.Available = false;
                mSendTSMI.Available = false;
            }
        }
    }
}
