/*
 * Adds the IEC103 device port case to the shared device port node helper. It narrows the
 * compatible type string and wraps matching elements in a hidden IEC103DevicePortTLVElement that
 * carries this node's context menu and toolbar.
 */
#region Namespace(s)

using System.Globalization;
using Studio.Data.Driver.Iec103;
using Studio.Data.Model;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using Studio.View.Module.IEC103.TLV.Elements;

#endregion

namespace Studio.View.Module.IEC103
{
    public class IEC103DevicePortNodeHelper : AbstractDevicePortNodeHelper
    {
        #region Implementation of IRecentElementNodeHelper

        /// <summary>
        /// Appends ",3" to the base type string with invariant formatting, so a base value of "P"
        /// gives "P,3".
        /// </summary>
        public override string CompatibleType => string.Format(CultureInfo.InvariantCulture, "{0},3", base.CompatibleType);

        public override TLVElement CreateTLVElement(IElement element)
        {
            // The as cast yields null for any other proxy type, which sends control to the null
            // return below.
            var proxy = DataFacade.CreateProxy(element) as Iec103DevicePortProxy;

            if (proxy != null)
            {
                TLVElement tlvElement = new IEC103DevicePortTLVElement(proxy)
                {
                    IsHidden = true,
                    Menu = NodeContextMenu,
                    Toolbar = NodeToolStrip
                };

                tlvElement.Refresh();

                return tlvElement;
            }

            return null;
        }

        #endregion
    }
}
