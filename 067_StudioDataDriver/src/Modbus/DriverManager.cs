using System;
using System.IO;
using System.Threading;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Collections.ObjectModel;
using System.Diagnostics;

using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Library;
using Studio.Data.Driver.File;
using Studio.Data.Driver.File.Modbus;
using Studio.Data.Driver.Command.Modbus;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Library.Device.Command;

namespace Studio.Data.Driver.Modbus
{
	/// <summary>
	/// <c>DriverManager</c> singleton class for Modbus driver manager;
	/// Can create an <c>ModbusDeviceProxy</c> object.
	/// Can create an <c>ModbusDevicePortProxy</c> object.
	/// Can create an <c>ModbusSerialConnectionProxy</c> object.
	/// Can create an <c>ModbusModemConnectionProxy</c> object.
	/// Can create an <c>ModbusParallelConnectionProxy</c> object.
	/// Can create an <c>ModbusEthernetConnectionProxy</c> object.
	/// Can create an <c>AModbusCommandControl</c> object.
	/// Can create an <c>AModbusErrorListWrapper</c> object.
	/// </summary>
	public partial class DriverManager : IDriverManager
	{
		//Singleton class instance
		private static readonly object mSyncLock = new object();
		private bool m_bModbusBridgeState;
		private bool m_bCommunicationLock;
		private static DriverManager mDriverInstance;

		/// <summary>
		/// Format to use when formatting date in "Event Logs".
		/// </summary>
		private static string mDateFormatInEventLogs;
		private AModbusCommandControl m_pCommandControl;
		private AModbusErrorListWrapper m_pErrorListWrapper;

		#region MAIN interface methods
		/// <summary>
		/// Setup the connection instance;
		/// </summary>
		/// <param name="connParameters">Connection parameters.</param>
		/// <param name="connTunnelHandle">Handle to an "tunnel" connection (e.g. "TCP/IP").</param>
		/// <returns>True - if success; False - otherwise;</returns>
		[return: MarshalAs(UnmanagedType.U1)]
		public virtual bool SetupConnection(IConnectionParameters connParameters, IntPtr connTunnelHandle)
		{
			return false;
		}
		#endregion

		#region Singleton class
		/// <summary>
		/// Returns reference to the instance of class.
		/// Singleton implementation.
		/// </summary>
		/// <returns>Reference to <b>DriverManager</b>.</returns>
		public static DriverManager GetInstance()
		{
			// Double-checked creation: the outer test skips the lock once the instance exists, and
			// the inner test stops two threads that both passed the outer test from building two
			// instances.
			if (null == mDriverInstance)
			{
				Monitor.Enter(mSyncLock);
				if (null == mDriverInstance)
				{
					mDriverInstance = new DriverManager();
				}
				// If the constructor throws, this Exit is skipped and the lock stays held, because
				// there is no try/finally.
				Monitor.Exit(mSyncLock);
			}

			return mDriverInstance;
		}
		#endregion

		/// <summary>
		/// Relay types are offered only for the measurement setting feature; every other feature
		/// gets null.
		/// </summary>
		readonly AModbusRelayTypeCollection mTypes = new AModbusRelayTypeCollection();
		public virtual ARelayTypeCollection GetRelayTypes(int feature)
		{
			if (feature == (int)DeviceFeature.MeasurementSetting)
			{
				return this.mTypes;
			}
			return null;
		}

		/// <summary>
		/// The list is static but is filled by the private constructor, so it stays empty until
		/// GetInstance has run once.
		/// </summary>
		private static readonly List<IElementProxyFactory> mProxiesList = new List<IElementProxyFactory>();
		/// <summary>
		/// Returns list of proxy factories for Modbus protocol
		/// </summary>
		public virtual ReadOnlyCollection<IElementProxyFactory> ProxyFactories
		{
			get { return mProxiesList.AsReadOnly(); }
		}

		public virtual bool IsDNP3Supported
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return false;
			}
		}

		/// <summary>
		///
		/// </summary>
		public virtual string DataModelDirectory
		{
			get
			{
				return string.Empty;
			}
		}
		/// <summary>
		/// Returns <c>true</c> if Modbus Bridge has been initialized.
		/// <remarks>This property is not used anymore in Modbus. Only required by interface.</remarks>
		/// </summary>
		public virtual bool IsBridgeInitialized
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return true;
			}
		}

		/// <summary>
		/// Required by interface only.
		/// </summary>
		public virtual bool GeneralDriver
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return true;
			}
		}

		public virtual bool CommunicationLock
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get		{ return m_bCommunicationLock; }
			[param: MarshalAs(UnmanagedType.U1)]
			set		{ m_bCommunicationLock = value; }
		}

		/// <summary>
		/// Set the storage path.
		/// </summary>
		public virtual string StorageDirectory
		{
			set {}
		}

		/// <summary>
		/// Retrieves common file folders for any protocol.
		/// </summary>
		/// <param name="port"></param>
		/// <returns></returns>
		public virtual ReadOnlyCollection<DataFileFolder> PrepareDevicePortFolders(DataDevicePort port)
		{
			// The port's parent is expected to be a DataDevice; if it is not, device is null and
			// the IsTemplate check below throws.
			var device = port.Parent as DataDevice;
			var folderTypeIds = new List<int>(new List<int>());
			// Folder types the port already holds are collected first so that no second folder of
			// the same type is created.
			if (null != port.Elements)
			{
				foreach (IElement element in port.Elements)
				{
					var elem = element as DataFileFolder;
					if (null != elem)
					{
						folderTypeIds.Add(elem.FolderTypeId);
					}
				}
			}

			var result = new List<DataFileFolder>();
			//create basic FileFolder for "Settings", always - "*.set"
			if (!folderTypeIds.Contains((int)Studio.Data.Model.Configuration.FileFolderEnum.Settings))
			{
				// Id -1 marks a new folder; the Settings folder is added for template and real
				// devices alike.
				result.Add(new DataFileFolder(-1, (int)Studio.Data.Model.Configuration.FileFolderEnum.Settings, string.Empty, string.Empty, string.Empty, "*.set", port));
			}

			//create additional folders for real(not template) device (Event Logs, Disturbance Records and Readout)
			if (false == device.IsTemplate)
			{
				//create basic FileFolder for "Event Logs" - "*.eve"
				if (!folderTypeIds.Contains((int)Studio.Data.Model.Configuration.FileFolderEnum.EventLogs))
				{
					result.Add(new DataFileFolder(-1, (int)Studio.Data.Model.Configuration.FileFolderEnum.EventLogs, string.Empty, string.Empty, string.Empty, "*.eve", port));
				}

				//create basic FileFolder for "Disturbance Records" - "*.cfg"
				if (!folderTypeIds.Contains((int)Studio.Data.Model.Configuration.FileFolderEnum.DR))
				{
					result.Add(new DataFileFolder(-1, (int)Studio.Data.Model.Configuration.FileFolderEnum.DR, string.Empty, string.Empty, string.Empty, "*.cfg", port));
				}

				//create basic FileFolder for "Readout" - "*.mea;*.csv"
				if (!folderTypeIds.Contains((int)Studio.Data.Model.Configuration.FileFolderEnum.Readout))
				{
					result.Add(new DataFileFolder(-1, (int)Studio.Data.Model.Configuration.FileFolderEnum.Readout, string.Empty, string.Empty, string.Empty, "*.mea;*.csv", port));
				}
			}

			// Only folders that are missing are returned; when the port already has all of them,
			// the list is empty rather than null.
			return result.AsReadOnly();
		}

		public virtual ReadOnlyCollection<DataFileFolder> UpdateDevicePortFolders(DataDevicePort port)
		{
			return null;
		}

		public virtual void AnalyzeDeviceFeatures(DataDevice device)
		{
		}

		#region Create File
		public virtual object CreateFile(string path, DataDevice device, FileFolderEnum type, string icdTemplatePath)
		{
			return CreateFile(path, device, type);
		}

		/// <summary>
		/// retrieves instance of raw Modbus class
		/// </summary>
		/// <param name="path">path to the file</param>
		/// <param name="device">device to retrieve type & model from</param>
		/// <param name="type">type of file</param>
		/// <returns>true - success; false - fail</returns>
		public virtual object CreateFile(string path, DataDevice device, FileFolderEnum type)
		{
			// Only Settings and Readout files can be created; any other folder type throws, and a
			// null device then throws while the message is built.
			switch(type)
			{
				case FileFolderEnum.Settings:
					return CreateSettingsFile(path, device);
				case FileFolderEnum.Readout:
					return CreateReadout(path, device);
				default:
					throw new Exception(string.Format("Not implemented. FileFolderType: {0}. Device: {1}.", type, device.ToString()));
			}
		}

#pragma warning disable IDE0060 // Remove unused parameter
		public virtual string[] GetIcdFiles(string path, DataDevice device, FileFolderEnum type) { return null; }
#pragma warning restore IDE0060 // Remove unused parameter

		#endregion

		#region Raw file wrappers
		/// <summary>
		/// retrieves instance of class for specific file/device type
		/// </summary>
		/// <param name="path">file path</param>
		/// <param name="device">service device (to retrieve type & model)</param>
		/// <param name="type">settings/DR/EL</param>
		/// <param name="fileExits">whether the file should exist (true - to open existing file, false - to be able to create new)</param>
		public virtual object GetFileWrapper(string path, DataDevice device, FileFolderEnum type, [MarshalAs(UnmanagedType.U1)] bool fileExits)
		{
			// When fileExits is true and the file is missing, null is returned and no wrapper is
			// built; with false, a wrapper for a new file is returned.
			if (fileExits && !System.IO.File.Exists(path))
			{
				return null;
			}
			switch (type)
			{
				case FileFolderEnum.Settings:
					//Settings
					var result1 = new AModbusFile();
					// Each wrapper takes the path split into directory and file name; for example
					// "C:\d\a.set" gives FilePath "C:\d" and FileName "a.set".
					result1.FilePath = Path.GetDirectoryName(path);
					result1.FileName = Path.GetFileName(path);
					return result1;
				case FileFolderEnum.DR:
					//DR
					var result2 = new AModbusDRFile();
					result2.FileName = Path.GetFileName(path);
					result2.FilePath = Path.GetDirectoryName(path);
					return result2;
				case FileFolderEnum.EventLogs:
					var result3 = new AModbusEventFile();
					result3.FilePath = Path.GetDirectoryName(path);
					result3.FileName = Path.GetFileName(path);
					return result3;
				// Readout and other folder types have no wrapper here and give null.
				default:
					break;
			}
			return null;
		}
		#endregion

		#region Initialization
		/// <summary>
		/// Initialize  the Modbus GBS Driver .
		/// </summary>
		public virtual void Initialize(ValueType windowHandle)
		{
			// Features are cleared first so a repeat Initialize cannot add duplicates; if the
			// bridge fails to start, the list stays empty and the driver reports no features.
			mFeaturesList.Clear();
			if (InitModbusBridge(windowHandle))
			{
				mFeaturesList.Add((int)DeviceFeature.MeasurementSetting);
				mFeaturesList.Add((int)DeviceFeature.EventLogs);
				mFeaturesList.Add((int)DeviceFeature.DisturbanceRecords);
				mFeaturesList.Add((int)DeviceFeature.Readout);
			}
			// Relay types are loaded whether or not the bridge started.
			this.mTypes.Load();
		}

		public virtual void ReInitialize()
		{

		}
 		#endregion

		#region Shut down
		/// <summary>
		/// Shut down protocol dll.
		/// </summary>
		public virtual void Shutdown()
		{
			// Relay types are cleared and the bridge state is reset, so IsFeatureSupported returns
			// false until the driver is initialized again.
			this.mTypes.Clear();
			AModbusDll.Shut();
			m_bModbusBridgeState = false;
		}

		public bool ModbusBridgeInitialized
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get { return m_bModbusBridgeState; }
		}
		#endregion
		/// <summary>
		/// Runs once through GetInstance; it fills the static factory and protocol lists, so a
		/// second instance would add duplicate entries.
		/// </summary>
		private DriverManager()
		{
			m_bCommunicationLock = false;
			m_pCommandControl = null;

			//prepare proxy factories
			//MODBUS device proxies
			mProxiesList.Add(new ModbusSerialConnectionProxyFactory());
			mProxiesList.Add(new ModbusEthernetConnectionProxyFactory());
			mProxiesList.Add(new ModbusModemConnectionProxyFactory());
			mProxiesList.Add(new ModbusParallelConnectionProxyFactory());
			mProxiesList.Add(new ModbusDeviceProxyFactory());
			mProxiesList.Add(new ModbusDevicePortProxyFactory());

			//auxiliary structures
			mProtocolsList.Add((int)ProtocolTypeEnum.Modbus);
		}

		private void ShutDownModbusBridge()
		{
			AModbusDll.Shut();
			m_bModbusBridgeState = false;
		}

		private object CreateSettingsFile(string path, DataDevice device)
		{
			if (null == device)
			{
				Debug.WriteLine("DriverManager::CreateSettingsFile(): Device [DataDevice] is null.");
				return null;
			}

			var LFile = new AModbusFile();
			LFile.FileName = Path.GetFileName(path);
			LFile.FilePath = Path.GetDirectoryName(path);

			LFile.Type = device.Type;
			LFile.Model = device.Model;
			LFile.Language = device.Language;

			// A result of 0 means success; the file is written only after it was created, and any
			// nonzero result from Create or Write gives null.
			if (0 == LFile.Create())
			{
				// The device model is put in front of the existing header text, on its own line.
				LFile.UserHeaderDescription = string.Format("Model: {0}{1}{2}", device.Model, Environment.NewLine, LFile.UserHeaderDescription);
				if (0 == LFile.Write())
				{
					return LFile;
				}
			}

			return null;
		}

		private object CreateReadout(string path, DataDevice device)
		{
			// There is no null check here, so a null device throws.
			var LFile = new AModbusReadoutFile();
			LFile.Type = device.Type;
			LFile.Model = device.Model;
			LFile.Language = device.Language;
			LFile.FileName = Path.GetFileName(path);
			LFile.FilePath = Path.GetDirectoryName(path);

			if (0 == LFile.Create())
			{
				return LFile;
			}

			return null;
		}

		private string GetLanguageFromCiEnglishName(CultureInfo ci)
		{
			try
			{
				if (null == ci)
				{
					Debug.WriteLine("DriverManager::GetLanguageFromCiEnglishName(): ci is null. Lang -> default;");
					return "English";
				}

				var ciEnglishName = ci.EnglishName;
				var spaceIndex = ciEnglishName.IndexOf(" ");
				// Only the first word of the culture's English name is kept; for example "English
				// (United States)" gives "English".
				return spaceIndex < 0 ? ciEnglishName : ciEnglishName.Substring(0, spaceIndex);
			}
			catch (Exception e)
			{
				Debug.WriteLine(e.Message);
			}
			Debug.WriteLine("DriverManager::GetLanguageFromCiEnglishName(): Lang -> default;");
			return "English";
		}
	}
}
