using System.Globalization;
using Studio.View.Library.Module;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Data.Driver.Modbus;
using Studio.Data.Model;
using Studio.Infrastructure;
using Studio.Data.Facade.FilesManagement;
using Studio.Security;
using Studio.View.Module.Modbus.TLV;
using Studio.View.Module.Modbus.TLV.Elements;
using Studio.View.Module.General.TLV.Elements.Device;
using Studio.View.Module.Modbus.Documents.Events;
using Studio.View.Module.Modbus.Documents;

namespace Studio.View.Module.Modbus
{
	/// <summary>
	/// Represents the NodeHelper of an ModbusDevicePortProxy in the Explorer Window. NodeHelpers
	/// are used to simplify the task of graphically representing the datamodel of a module in
	/// trees.
	/// </summary>
	public class ModbusDevicePortNodeHelper : AbstractDevicePortNodeHelper
	{
		/// <summary>
		/// Acc√®de au type g√©n√©rique de noeud compatibles avec ce noeud
		/// </summary>
		public override string CompatibleType
		{
			get
			{
				// Protocol suffix 2 ties this helper to Modbus device ports only.
				return string.Format(CultureInfo.InvariantCulture, @"{0},{1}"
					, base.CompatibleType
					, 2);
			}
		}

		/// <summary>
		/// M√©thode appel√©e pour cr√©er l'√©l√©ment TLV dont a la charge ce helper
		/// </summary>
		/// <param name="element"></param>
		/// <returns></returns>
		public override TLVElement CreateTLVElement(IElement element)
		{
			// Returns null when the element's proxy is not a Modbus port proxy, so that no TLV
			// element is built for it.
			ModbusDevicePortProxy proxy = DataFacade.CreateProxy(element) as ModbusDevicePortProxy;
			if (proxy != null)
			{
				ModbusDevicePortTLVElement ret = new ModbusDevicePortTLVElement(proxy);
				// The port element is hidden, and its menu and toolbar are attached before
				// Refresh.
				ret.IsHidden = true;
				ret.Menu = NodeContextMenu;
				ret.Toolbar = NodeToolStrip;
				ret.Refresh();
				return ret;
			}
			return null;
		}
	}
}
