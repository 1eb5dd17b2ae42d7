/*
 * Builds the tree nodes of a view that lists P30-related elements holding settings files, leaving
 * out file folders and .txt files. CreateNode lets the base model build each node and hides it by
 * those rules. It then computes activity for visible nodes from the device proxy behind them and
 * sets colour, a bold font at system level, and the tooltip. The visibility checks walk the data
 * tree upward to a parent device, or downward to child devices and files. The activity check reads
 * proxies either from the node itself or, for files, from the data facade.
 */
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Module.Connection.TLV.Elements.Connection;
using Studio.View.Module.Device.TLV.Elements.Device.TemplateWizardFilterItems;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.TLV.Elements.ConnectionsFolder;
using Studio.View.Module.General.TLV.Elements.Device;
using Studio.View.Module.General.TLV.Elements.File;
using Studio.View.Module.General.TLV.Elements.FileFolder;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;

namespace Studio.View.Module.Systems.Managers.Models
{
	class SavePx30SettingsInPrintFilesModel : TLVModel
	{
		/// <summary>
		/// Used only to find the proxy of a file's parent device when deciding whether a file node
		/// is active.
		/// </summary>
		private readonly IDataFacade mDataFacade;

		public SavePx30SettingsInPrintFilesModel(NodeHelperCollection helpers, IDataFacade dataFacade) : base(helpers)
		{
			nodeSelector = new ExportNodeSelector();
			mDataFacade = dataFacade;
		}

		protected override TLVElement CreateNode(IElement element)
		{
			TLVElement newElement = base.CreateNode(element);

			// Nodes without an underlying data item are returned exactly as the base built them.
			if (newElement.Data == null || newElement.Data.Data == null)
			{
				return newElement;
			}

			// Hidden unless the element is a P30 device, lies under one or contains one. File
			// folders, elements with no settings file in or below them, and files with a .txt
			// extension are also hidden. The checks short-circuit in this order, so later ones run
			// only when earlier ones pass.
			newElement.IsHidden = !IsPx30Element(newElement) ||
								  newElement is FileFolderTLVElement ||
								  !ElementContainsSettingsFile(newElement) ||
								  ElementIsPrintFile(newElement);

			if (!newElement.IsHidden)
			{
				// Hidden nodes keep the IsActive value set by the base, which still decides their
				// colour.
				newElement.IsActive = IsElementActive(newElement);
			}

			newElement.ForeColor = newElement.IsActive ? Color.Black : Color.Gray;

			// System-level nodes are bold and turn black, even when inactive, if the selector has
			// no destination type or targets a StorageProxy.
			if (newElement.Data.Data.Level == SystemStructureLevelEnum.System)
			{
				newElement.NodeFont = newElement.BoldViewFont;

				if (newElement.NodeSelector != null)
				{
					if (newElement.NodeSelector.DestinationElementType == null ||
						newElement.NodeSelector.DestinationElementType is StorageProxy)
					{
						newElement.ForeColor = Color.Black;
					}
				}
			}

            string newElementToolTip = string.Empty;

			// Inactive nodes say not supported and active device nodes show their presented model;
			// all others get an empty tooltip.
			if (!newElement.IsActive)
			{
				newElementToolTip = LanguageResources.GetString("NotSupported");
			}
			else if (newElement is DeviceTLVElement)
			{
				IDeviceProxy deviceProxy = newElement.Data as IDeviceProxy;

				if (deviceProxy != null)
				{
					newElementToolTip = LanguageResources.GetString("DeviceModel") + ": " + deviceProxy.PresentedDeviceModel;
				}
			}

			newElement.ToolTip = newElementToolTip;

			return newElement;
		}

		/// <summary>
		/// Looks in three directions: the element's own data, its first DataDevice parent, and all
		/// DataDevice descendants. A system or other container holding any P30 device therefore
		/// stays visible.
		/// </summary>
		private bool IsPx30Element(TLVElement tlvElement)
        {
			if (tlvElement == null || tlvElement.Data == null || tlvElement.Data.Data == null)
            {
				return false;
            }

			DataDevice element = tlvElement.Data.Data as DataDevice;
			if (element != null && element.DeviceType == DeviceTypesEnum.P30)
            {
				return true;
            }

			DataDevice parent = tlvElement.Data.Data.GetFirstParentByType<DataDevice>();
			if (parent != null && parent.DeviceType == DeviceTypesEnum.P30)
            {
				return true;
            }

			DataDevice[] children = tlvElement.Data.Data.GetAllChildrenByType<DataDevice>();
			if (children.Any(dev => dev.DeviceType == DeviceTypesEnum.P30))
			{
				return true;
			}

			return false;
        }

		private bool ElementContainsSettingsFile(TLVElement tlvElement)
		{
			//For devices and elements inside device
			int[] fileTypesEnums = { (int)PrimaryFileFolderTypesEnum.SettingFiles };

			return ElementContainsSpecifiedFileTypes(tlvElement, fileTypesEnums);
		}

		private bool ElementContainsSpecifiedFileTypes(TLVElement tlvElement, IEnumerable<int> fileTypesEnums)
		{
			// Connection folders and connections never count as holding settings files.
			if (tlvElement is ConnectionsFolderTLVElement ||
				tlvElement is ConnectionTLVElement)
			{
				return false;
			}

			FileTLVElement fileElement = tlvElement as FileTLVElement;

			// A file qualifies only when the folder directly containing it has an accepted type.
			if (fileElement != null)
			{
				if (fileElement.Data != null)
				{
					DataFile file = fileElement.Data.Data as DataFile;
					if (file != null)
					{
						DataFileFolder parentFolder = file.Parent as DataFileFolder;
						if (parentFolder != null)
						{
							return fileTypesEnums.Contains(parentFolder.FolderTypeId);
						}
					}
				}

				return false;
			}
			//For substation
			if (tlvElement != null && tlvElement.Data != null && tlvElement.Data.Data != null)
			{
                // Device ports are excluded. Other elements qualify when at least one descendant
                // file sits directly in a folder of an accepted type.
                if (tlvElement.Data.Data is DataDevicePort)
                {
                    return false;
                }

                DataFile[] dataFiles = tlvElement.Data.Data.GetAllChildrenByType<DataFile>();

				return dataFiles != null && dataFiles.Any(f =>
				{
					DataFileFolder parentFolder = f.Parent as DataFileFolder;
					return parentFolder != null && fileTypesEnums.Contains(parentFolder.FolderTypeId);
				});
			}

			// An element without a data item counts as containing the files.
			return true;
		}

		private bool ElementIsPrintFile(TLVElement tlvElement)
        {
			FileTLVElement fileElement = tlvElement as FileTLVElement;

			if (fileElement != null)
			{
				if (fileElement.Data != null)
				{
					DataFile file = fileElement.Data.Data as DataFile;
					if (file != null)
					{
						// Matches the extension in any letter case, so a name ending in .TXT
						// counts as a print file. Non-file nodes and files without a DataFile item
						// never do.
						return Path.GetExtension(file.Name).EndsWith(".txt", StringComparison.InvariantCultureIgnoreCase);
					}
				}

				return false;
			}

			return false;
		}

		private bool IsElementActive(TLVElement tlvElement)
		{
			DeviceTLVElement deviceElement = tlvElement as DeviceTLVElement;

			// Device nodes are active only when their own proxy reports both model and type as
			// supported.
			if (deviceElement != null)
			{
				IDeviceProxy deviceProxy = deviceElement.Data as IDeviceProxy;

				if (deviceProxy == null)
				{
					return false;
				}

				return deviceProxy.IsModelSupported && deviceProxy.IsTypeSupported;
			}

			if (tlvElement is FileFolderTLVElement || tlvElement is FileTLVElement)
			{
				if (tlvElement.Data == null || tlvElement.Data.Data == null)
				{
					return false;
				}

				// File and folder nodes inherit activity from the nearest device above them, via
				// the facade's proxy table; with no device or no proxy they are inactive.
				DataDevice dataDevice = tlvElement.Data.Data.GetFirstParentByType<DataDevice>();
				if (dataDevice == null)
				{
					return false;
				}

				IDeviceProxy deviceProxy = mDataFacade.Proxies[dataDevice] as IDeviceProxy;

				if (deviceProxy == null)
				{
					return false;
				}

				return deviceProxy.IsModelSupported && deviceProxy.IsTypeSupported;
			}

			// Any other kind of node counts as active.
			return true;
		}
	}
}
