using Studio.View.Library.Module;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using System.Globalization;
using Studio.Data.Library.Device;
using Studio.Data.Model;
using Studio.Data.Facade;
using Studio.Security;
using System;
using Studio.View.Module.Modbus.TLV;
using Studio.View.Module.Modbus.TLV.Elements;

namespace Studio.View.Module.Modbus
{
	/// <summary>
	/// Represents the NodeHelper of an ModbusDeviceProxy in the Explorer Window. NodeHelpers
	/// are used to simplify the task of graphically representing the datamodel of a module in
	/// trees.
	/// </summary>
	public class ModbusDeviceNodeHelper : AbstractDeviceNodeHelper
	{
		/// <summary>
		/// Acc√®s au type de Proxy √† manipuler
		/// </summary>
		public override string CompatibleType
		{
			get
			{
				// Built from the DataDevice type name instead of base.CompatibleType, followed by
				// protocol 2.
				return string.Format(CultureInfo.InvariantCulture, "{0},{1}"
					, typeof(DataDevice).ToString() 
					, 2);
			}
		}

		/// <summary>
		/// Called to create the TLV element.
		/// Return null to create the tree node without the tlv element
		/// If you return a TLV element and want to hide it (to show it only above a certain level)
		/// please build the element from the base method
		/// </summary>
		/// <param name="element"></param>
		/// <returns></returns>
		public override TLVElement CreateTLVElement(IElement element)
		{
			// Any IDeviceProxy is accepted. A null return creates the tree node without a TLV
			// element.
			IDeviceProxy proxy = DataFacade.CreateProxy(element) as IDeviceProxy;
			if (proxy != null)
			{
				ModbusDeviceTLVElement ret = new ModbusDeviceTLVElement(proxy);
				ret.Menu = NodeContextMenu;
				ret.Toolbar = NodeToolStrip;
				ret.Refresh();
				return ret;
			}
			return null;
		}

		/// <summary>
		/// Update items according to the selection
		/// </summary>
		/// <param name="proxy"></param>
		protected override void OnSelectionChanged(IElementProxy proxy)
		{
			// Call the base method
			base.OnSelectionChanged(proxy);
			// Perform specific actions
			if (proxy != null && IsCompatible(proxy.Data))
			{
				// V√©rification du droit d'acc√®s
				bool right = Studio.Security.Tools.IsElementAccessible(proxy.Data);
				// Le mod√®le est-il s√©lectionnable (support√© par ce lib)
				bool modelOK = false;
				// Pas besoin de convertion sur ce module
				bool onlyStored = false;
				// When the device has no registered proxy, modelOK stays false and both
				// extract-all items are hidden.
				DataDevice dataDevice = proxy.Data as DataDevice;
				if(dataDevice != null
				    && DataFacade.Proxies.Contains(dataDevice) == true)
				{
					modelOK = ((IDeviceProxy)DataFacade.Proxies[dataDevice]).IsModelSupported;
					onlyStored = dataDevice.IsTemplate;
				}
				// On demande la valeur des items du menu en fonction occurence
				mExtractAllRecordsTSMI.Available = right && modelOK && !onlyStored;
				// This repeats the template check already made for the records item. In effect
				// both items share the same rule.
				mExtractAllConfigurationsTSMI.Available = mExtractAllRecordsTSMI.Available && !onlyStored;
			}
		}
	}
}
