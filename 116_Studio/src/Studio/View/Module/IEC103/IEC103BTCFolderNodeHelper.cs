/*
 * Handles the IEC103 folder node for the operating range data table. It narrows the inherited
 * compatibility key to that service type and the CS103 category. For a matching element it builds
 * a TLV element around the element's proxy, attaches this helper's menu and toolbar, and refreshes
 * it.
 */
using System;
using Studio.View.Module.General.NodeHelper;
using Studio.Data.Driver.Iec103;
using Studio.Data.Model;
using System.Globalization;
using Studio.View.Module.General.TLV;
using Studio.View.Module.IEC103.TLV.Elements;

namespace Studio.View.Module.IEC103
{
    public class IEC103BTCFolderNodeHelper : AbstractExFileFolderNodeHelper
    {
        #region Public properties

        public override string CompatibleType
        {
            get 
            {
                // Appends the service type as a 16-bit number and the category as a byte to the
                // base key, comma separated. Invariant culture keeps the key text independent of
                // the user's locale.
                return String.Format(CultureInfo.InvariantCulture, "{0},{1},{2}", base.CompatibleType, (UInt16)Iec103DataServiceType.OperatingRangeDataTable, (byte)Iec103DataServiceCategory.CS103);
            }
        }

        #endregion 

        #region Public methods

        public override TLVElement CreateTLVElement(IElement element)
        {
            Iec103BTCFolderProxy proxy = (DataFacade.CreateProxy(element) as Iec103BTCFolderProxy);
            // Returns null when the proxy is not an Iec103BTCFolderProxy, so callers must handle a
            // null element.
            if (proxy != null)
            {
                IEC103BTCFolderTLVElement elt = new IEC103BTCFolderTLVElement(proxy)
                {
                    Menu = NodeContextMenu,
                    Toolbar = NodeToolStrip,
                };
                elt.Refresh();
                return elt;
            }

            return null;
        }

        #endregion
    }
}
