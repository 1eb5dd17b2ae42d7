using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

using Melrovex.Common;

using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Facade.Context;
using Studio.Data.Library;
using Studio.Data.Library.Container;
using Studio.Data.Library.Device;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Logger;

namespace Studio.Data.Facade
{
	/// <summary>
	/// The facade: holds the selection, the element proxies and their factories, the loaded
	/// drivers, and answers the device-support questions through the drivers.
	/// </summary>
	public class DataFacade : IDataFacade
	{
		#region Fields

		private readonly DriverCollection mDrivers = new DriverCollection();
		private readonly ElementProxyCollection mProxies = new ElementProxyCollection();
		private readonly ElementProxyFactorySet mProxyFactories = new ElementProxyFactorySet();
		private readonly SelectionHistory mSelectionHistory = new SelectionHistory();
		private readonly ContextElements mContextElements = new ContextElements();
		private IElementProxy mSelectedElement;

		#endregion

		#region Events

		public event EventHandler<EventArgs<IElementProxy>> SelectionChanged;
		public event EventHandler<EventArgs<IElementProxy>> ElementNeedsRefresh;
		public event EventHandler Initializing;
		public event EventHandler Initialized;

		#endregion

		#region Constructors

		/// <summary>
		/// Creates the main container and registers the proxy factories of the data library; the
		/// drivers add theirs on Initialize.
		/// </summary>
		public DataFacade()
		{
			this.MainContainer = new ContainerFacade();
			IElementProxyFactory[] factories =
			{
				new StorageProxyFactory(), new SubStationProxyFactory(), new VoltageLevelProxyFactory(), new BayProxyFactory(),
				new ConnectionFolderProxyFactory(), new SettingsFolderProxyFactory(), new DisturbancesFolderProxyFactory(),
				new EventsFolderProxyFactory(), new MenuTextFolderProxyFactory(), new IEC61850FolderProxyFactory(),
				new ReadoutFolderProxyFactory(), new IEC61850Ed2FolderProxyFactory(), new UserDataFolderProxyFactory(),
				new FileProxyFactory(), new Iec61850FileProxyFactory(), new Iec61850Ed2FileProxyFactory(),
				new UnsupportedProxyFactory()
			};
			foreach (IElementProxyFactory factory in factories)
			{
				this.mProxyFactories.Add(factory);
			}
		}

		#endregion

		#region Properties

		public bool IsInitialized { get; private set; }
		public IContainerFacade MainContainer { get; set; }
		public SelectionHistory SelectionHistory { get { return this.mSelectionHistory; } }
		public ContextElements ContextElements { get { return this.mContextElements; } }
		public DriverCollection Drivers { get { return this.mDrivers; } }
		public ElementProxyCollection Proxies { get { return this.mProxies; } }
		public ElementProxyFactorySet ProxyFactories { get { return this.mProxyFactories; } }

		/// <summary>
		/// Setting another element records it in the history and broadcasts it.
		/// </summary>
		public IElementProxy SelectedElement
		{
			get { return this.mSelectedElement; }
			set
			{
				if (this.mSelectedElement == value)
				{
					return;
				}
				this.mSelectedElement = value;
				if (value != null)
				{
					this.mSelectionHistory.Add(value);
				}
				this.BroadcastSelection();
			}
		}

		#endregion

		#region Initialization

		/// <summary>
		/// Loads and initializes the drivers found beside the program; path is the storage
		/// directory handed to them.
		/// </summary>
		public void Initialize(IntPtr mainWindowHandle, string path)
		{
			if (this.Initializing != null)
			{
				this.Initializing(this, EventArgs.Empty);
			}
			this.mDrivers.Initialize(mainWindowHandle, this);
			if (!string.IsNullOrEmpty(path))
			{
				this.mDrivers.SetStorageDirectory(path);
			}
			this.IsInitialized = true;
			if (this.Initialized != null)
			{
				this.Initialized(this, EventArgs.Empty);
			}
		}

		public void Release()
		{
			this.mDrivers.Release(this);
			this.mProxies.Clear();
			this.mSelectedElement = null;
			this.IsInitialized = false;
		}

		#endregion

		#region Selection and proxies

		public void BroadcastSelection()
		{
			if (this.SelectionChanged != null)
			{
				this.SelectionChanged(this, new EventArgs<IElementProxy>(this.mSelectedElement));
			}
		}

		/// <summary>
		/// Creates (or returns the existing) proxy of an element, from the most specific factory
		/// that takes it: element type with its folder type, file type, protocol or device type,
		/// then the element type alone, then the factory for unsupported elements.
		/// </summary>
		public IElementProxy CreateProxy(IElement element)
		{
			if (element == null)
			{
				return null;
			}
			if (this.mProxies.Contains(element))
			{
				return this.mProxies[element];
			}

			string type = element.GetType().ToString();
			List<string> keys = new List<string>();
			DataFileFolder folder = element as DataFileFolder;
			if (folder != null)
			{
				keys.Add(string.Format("{0},{1}", type, folder.FolderTypeId));
			}
			DataFile file = element as DataFile;
			if (file != null)
			{
				keys.Add(string.Format("{0},{1}", type, (int)file.DataFileType));
			}
			IProtocolType protocol = element as IProtocolType;
			if (protocol != null)
			{
				keys.Add(string.Format("{0},{1}", type, protocol.ProtocolType));
			}
			IDeviceType deviceType = element as IDeviceType;
			if (deviceType != null)
			{
				keys.Add(string.Format("{0},{1}", type, deviceType.DeviceType));
			}
			keys.Add(type);
			keys.Add(typeof(IElement).ToString());

			foreach (string key in keys)
			{
				if (!this.mProxyFactories.Contains(key))
				{
					continue;
				}
				IElementProxy proxy = this.mProxyFactories[key].Create(element);
				if (proxy != null)
				{
					this.mProxies.Add(proxy);
					return proxy;
				}
			}
			return null;
		}

		public void DeleteProxy(IElement element)
		{
			if (element != null && this.mProxies.Contains(element))
			{
				if (this.mSelectedElement != null && this.mSelectedElement.Data == element)
				{
					this.mSelectedElement = null;
				}
				this.mProxies.Remove(element);
			}
		}

		public void DeleteProxyRecurent(IElement element)
		{
			if (element == null)
			{
				return;
			}
			foreach (IElement child in element.Elements.ToList())
			{
				this.DeleteProxyRecurent(child);
			}
			this.DeleteProxy(element);
		}

		public string GetElementPath(IElementProxy proxy)
		{
			List<string> names = new List<string>();
			for (IElement element = proxy.Data; element != null; element = element.Parent)
			{
				names.Insert(0, element.Name);
			}
			return string.Join("/", names.ToArray());
		}

		/// <summary>
		/// Checks the device of the element against its driver.
		/// </summary>
		public void ValidateElementProxy(IElementProxy proxy)
		{
			if (proxy == null || proxy.Data == null)
			{
				return;
			}
			DataDevice device = proxy.Data as DataDevice ?? proxy.Data.GetFirstParentByType<DataDevice>();
			if (device == null || !this.mProxies.Contains(device))
			{
				return;
			}
			IDeviceProxy deviceProxy = this.mProxies[device] as IDeviceProxy;
			if (deviceProxy != null)
			{
				this.ValidateDeviceSupport(deviceProxy);
			}
		}

		public void RefreshElement(IElementProxy proxy)
		{
			if (this.ElementNeedsRefresh != null)
			{
				this.ElementNeedsRefresh(this, new EventArgs<IElementProxy>(proxy));
			}
		}

		public IFileProxy[] GetSubFiles(IElement element)
		{
			if (element == null)
			{
				return null;
			}
			return element.GetAllChildrenByType<DataFile>()
				.Select(file => this.CreateProxy(file) as IFileProxy)
				.Where(proxy => proxy != null)
				.ToArray();
		}

		#endregion

		#region Devices

		public DataDevice[] GetDevices(IElement parent)
		{
			if (parent == null)
			{
				return null;
			}
			return parent.GetAllChildrenByType<DataDevice>();
		}

		public DataDevice[] GetDevicesForElement(IElement parent)
		{
			if (parent == null)
			{
				return new DataDevice[0];
			}
			DataDevice device = parent as DataDevice ?? parent.GetFirstParentByType<DataDevice>();
			if (device != null)
			{
				return new DataDevice[] { device };
			}
			return this.GetDevices(parent) ?? new DataDevice[0];
		}

		public void AnalyzeDeviceFeatures(DataDevice device)
		{
			IDriverManager manager = this.mDrivers.GetManager(device.ProtocolType);
			if (manager != null)
			{
				manager.AnalyzeDeviceFeatures(device);
			}
		}

		/// <summary>
		/// Also gives a new port its folders: the connection folder of a device (a template has
		/// none) and the file folders the driver prepares for the port.
		/// </summary>
		public void AnalyzeDeviceFeatures(DataDevice device, DataDevicePort port)
		{
			IDriverManager manager = this.mDrivers.GetManager(port.ProtocolType) ?? this.mDrivers.GetManager(device.ProtocolType);
			if (manager != null)
			{
				manager.AnalyzeDeviceFeatures(device);
				if (!device.IsTemplate && !port.Elements.OfType<DataConnectionFolder>().Any())
				{
					this.MainContainer.Insert(new DataConnectionFolder(port), port);
				}
				foreach (DataFileFolder folder in manager.PrepareDevicePortFolders(port) ?? new ReadOnlyCollection<DataFileFolder>(new DataFileFolder[0]))
				{
					this.MainContainer.Insert(folder, port);
				}
			}
		}

		/// <summary>
		/// Marks the device proxy with whether its driver knows the device's type and model.
		/// </summary>
		public void ValidateDeviceSupport(IDeviceProxy proxy)
		{
			DataDevice device = proxy.TypedData;
			IDriverManager manager = this.mDrivers.GetManager(device.ProtocolType);
			ReadOnlyCollection<ARelayType> types = this.GetSupoortedDeviceTypes(1);
			proxy.IsTypeSupported = manager != null && this.IsSupportedType(types, device.Type);
			ARelayModelCollection models = proxy.IsTypeSupported ? this.GetModels(types, device.Type) : null;
			proxy.IsModelSupported = models != null && this.IsSupportedModel(models, device.Model, '?');
			proxy.IsBridgeInitialized = manager != null && manager.IsBridgeInitialized;
			proxy.IsValidated = true;
		}

		public bool IsDriverSupported(ProtocolTypeEnum protocol)
		{
			return this.mDrivers.GetManager((int)protocol) != null;
		}

		public bool IsAnyDeviceUsingGivenProtocolSupported(ProtocolTypeEnum protocol)
		{
			return this.GetSupoortedDeviceTypes(1).Any(type => type.ProtocolType == (int)protocol);
		}

		/// <summary>
		/// The relay types every driver supports for a feature.
		/// </summary>
		public ReadOnlyCollection<ARelayType> GetSupoortedDeviceTypes(int feature)
		{
			List<ARelayType> types = new List<ARelayType>();
			IEnumerator<IDriverManager> managers = this.mDrivers.GetEnumerator();
			while (managers.MoveNext())
			{
				try
				{
					ARelayTypeCollection collection = managers.Current.GetRelayTypes(feature);
					if (collection != null)
					{
						types.AddRange(collection);
					}
				}
				catch (Exception exception)
				{
					EventLogger.Instance.WriteException(exception);
				}
			}
			return types.AsReadOnly();
		}

		public bool IsSupportedType(ReadOnlyCollection<ARelayType> collection, string type)
		{
			return this.GetType(collection, type) != null;
		}

		public bool IsSupportedType(ARelayTypeCollection collection, string type)
		{
			return collection != null && collection.Any(item => TypeMatches(item, type));
		}

		public bool IsSupportedModel(ARelayModelCollection collection, string model, char extChar)
		{
			return FindModel(collection, model, extChar) != null;
		}

		public ARelayType GetType(ReadOnlyCollection<ARelayType> collection, string type)
		{
			return collection == null ? null : collection.FirstOrDefault(item => TypeMatches(item, type));
		}

		public ARelayModelCollection GetModels(ReadOnlyCollection<ARelayType> collection, string type)
		{
			ARelayType relayType = this.GetType(collection, type);
			return relayType == null ? null : relayType.Models;
		}

		/// <summary>
		/// The models of an IEC 103 relay type.
		/// </summary>
		public ARelayModelCollection GetIEC103Models(ReadOnlyCollection<ARelayType> collection, string type)
		{
			ARelayType relayType = collection == null ? null : collection.FirstOrDefault(item =>
				item.ProtocolType == (int)ProtocolTypeEnum.IEC103 && TypeMatches(item, type));
			return relayType == null ? null : relayType.Models;
		}

		public ARelayModelCollection GetModels(ARelayTypeCollection collection, string type)
		{
			ARelayType relayType = collection == null ? null : collection.FirstOrDefault(item => TypeMatches(item, type));
			return relayType == null ? null : relayType.Models;
		}

		public ALangDescCollection GetLanguages(ARelayModelCollection collection, string model, char extChar)
		{
			ARelayModel relayModel = FindModel(collection, model, extChar);
			return relayModel == null ? null : relayModel.Languages;
		}

		public ALangDescCollection GetLanguages(ARelayModel model)
		{
			return model == null ? null : model.Languages;
		}

		public ALangDescCollection GetLanguages(ReadOnlyCollection<ARelayType> collection, string deviceType, string deviceModelId)
		{
			return this.GetLanguages(this.GetModels(collection, deviceType), deviceModelId, '?');
		}

		public ReadOnlyCollection<string> GetAvailableLanguages(int protocol, int folderType, string deviceType, string deviceModel, char extraChar)
		{
			List<string> languages = new List<string>();
			IDriverManager manager = this.mDrivers.GetManager(protocol);
			if (manager != null)
			{
				ARelayTypeCollection types = manager.GetRelayTypes(folderType);
				ALangDescCollection descriptions = this.GetLanguages(this.GetModels(types, deviceType), deviceModel, extraChar);
				if (descriptions != null)
				{
					languages.AddRange(descriptions.Select(description => description.Name));
				}
			}
			return languages.AsReadOnly();
		}

		public ReadOnlyCollection<string> GetAvailableLanguages(int protocol, int folderType, string deviceType, string deviceModel)
		{
			return this.GetAvailableLanguages(protocol, folderType, deviceType, deviceModel, '?');
		}

		/// <summary>
		/// Compares two model numbers character by character; the wildcard character in either
		/// one matches any character. Both must have the same length.
		/// </summary>
		public static bool CompareDeviceModel(string model1, string model2, char wildcard)
		{
			if (model1 == null || model2 == null)
			{
				return false;
			}
			model1 = model1.Trim();
			model2 = model2.Trim();
			if (model1.Length != model2.Length)
			{
				return false;
			}
			for (int i = 0; i < model1.Length; i++)
			{
				if (model1[i] != wildcard && model2[i] != wildcard
					&& char.ToUpperInvariant(model1[i]) != char.ToUpperInvariant(model2[i]))
				{
					return false;
				}
			}
			return true;
		}

		private static bool TypeMatches(ARelayType relayType, string type)
		{
			return relayType != null && type != null
				&& string.Equals(relayType.Name.Trim(), type.Trim(), StringComparison.OrdinalIgnoreCase);
		}

		private static ARelayModel FindModel(ARelayModelCollection collection, string model, char extChar)
		{
			return collection == null ? null : collection.FirstOrDefault(item => CompareDeviceModel(item.Name, model, extChar));
		}

		#endregion
	}
}
