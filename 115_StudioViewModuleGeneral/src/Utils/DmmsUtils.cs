using System.Collections.Generic;
using Studio.Data;
using Studio.Data.Facade;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.View.Module.General.Utils
{
    /// <summary>
    /// Helpers that decide which devices of the station tree the device management service can be
    /// used with.
    /// </summary>
    public static class DmmsUtils
    {
        public enum DeviceScopeContext
        {
            dscUnknown,
            dscSelectedNode,
            dscRoot
        }

	  /// <summary>
	  /// S30 and EPro devices are refused before any proxy lookup, so they are never serviceable
	  /// whatever their proxy reports.
	  /// </summary>
	  private static bool CanServiceDevice(IDataFacade dataFacade, DataDevice dataDevice)
	  {
		    if (dataDevice.IsS30Device || dataDevice.IsEProDevice)
	      {
	            return false;
	      }
			
            bool result = false;

            // A device with no device proxy is treated as not serviceable.
            var proxy = dataFacade.Proxies.Contains(dataDevice) ? dataFacade.Proxies[dataDevice] as IDeviceProxy : null;
            if (null != proxy)
            {
                //Represent the factors that could prevent to get DTMS IP address
                //1) Old devices (B30/P30) that can't communicate with DTMS
                //2) Devices with old firmware version of the one we expect to be supported
                result = (proxy.IsTypeSupported && proxy.IsModelSupported && !dataDevice.IsS30Device);
            }

		    return result;
	      }

	  // if DmmsUtils.DeviceScopeContext has been set to Selected Node:
	  // 1. return a list containing the selected node (device) if it is effectively a device, or
	  // 2. return an empty list if the selected node type is not a device.
	  // Else DmmsUtils.DeviceScopeContext has been set to Root:
	  // 1. return recursively all existing devices of the substation (root/station/(vl/bay/)* ), or
	  // 2. return an empty list if there's no device node within tree's root.

        public static List<DataDevice> GetFilteredDataDevices(IDataFacade dataFacade, DeviceScopeContext deviceScopeContext)
        {
            // Start by fetching all existing devices of the tree
            var allDataDevices = new List<DataDevice>();

            IElement rootElement = null;

            // An unknown scope leaves the root null, so the result is always an empty list.
            switch (deviceScopeContext)
            {
                case DeviceScopeContext.dscSelectedNode:
                    if (dataFacade.SelectedElement != null)
                    {
                        rootElement = dataFacade.SelectedElement.Data;
                    }

                    // A selected device is added itself, and below its own device children are
                    // added too.
                    if (rootElement != null && rootElement is DataDevice)
                    {
                        allDataDevices.Add((DataDevice)rootElement);
                    }
                    break;

                case DeviceScopeContext.dscRoot:
                    {
                        IElement nodeForTest = null;

                        // Only the first top-level element is examined; it must map to a
                        // StorageProxy, otherwise nothing is collected.
                        if (dataFacade.MainContainer.Container.Elements.Count > 0)
                        {
                            nodeForTest = dataFacade.MainContainer.Container.Elements[0];

                            var storageProxy = dataFacade.Proxies.Contains(nodeForTest) ? dataFacade.Proxies[nodeForTest] as StorageProxy : null;
                            if (null != storageProxy)
                            {
                                rootElement = storageProxy.Data;
                            }
                        }
                    }
                    break;
            }

            var allFilteredDataDevices = new List<DataDevice>();

            if (null != rootElement)
            {
                // Every device below the root is gathered recursively, whatever station, voltage
                // level or bay it sits under.
                allDataDevices.AddRange(rootElement.GetAllChildrenByType<DataDevice>());
            }

            // Then get rid of devices we cannot communicate with
            foreach (var dataDevice in allDataDevices)
            {
                if (CanServiceDevice(dataFacade, dataDevice))
                {
                    allFilteredDataDevices.Add(dataDevice);
                }
            }

            return allFilteredDataDevices;
        }

	  /// <summary>
	  /// True when at least one device in the chosen scope passes the service filter; an empty tree
	  /// gives false.
	  /// </summary>
	  public static bool CanUseTorvatraService(IDataFacade dataFacade, DeviceScopeContext deviceScopeContext)
	  {
            return (GetFilteredDataDevices(dataFacade, deviceScopeContext).Count > 0);
	  }
    }
}
