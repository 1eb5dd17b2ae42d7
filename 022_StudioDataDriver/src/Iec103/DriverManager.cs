using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using Studio.Data.Driver;
using Studio.Data.Driver.Command;
using Studio.Data.Driver.Command.Iec103;
using Studio.Data.Driver.File;
using Studio.Data.Driver.File.Iec103;
using Studio.Data.Library;
using Studio.Data.Library.Device.Command;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.Iec103
{
    /// <summary>
    /// This class is a creational manager for protocol specific objects.
    /// </summary>
    public partial class DriverManager : IDriverManager
    {
        #region Private Fields
        /// <summary>
        /// This object is used to fildter proxies that can be created by this driver.
        /// </summary>
        private static readonly List<IElementProxyFactory> mProxiesList = new List<IElementProxyFactory>();
        /// <summary>
        /// This object contains proxies supported features
        /// </summary>
        private static readonly List<int> mFeaturesList = new List<int>();
        /// <summary>
        /// This object contains protocols supported by this driver.
        /// </summary>
        private static readonly List<int> mProtocolsList = new List<int>();
        /// <summary>
        /// This object is used for locking during a creation of the driver object.
        /// </summary>
        private static readonly object mSyncLock = new object();
        /// <summary>
        /// Contains driver specific file types.
        /// </summary>
        private readonly AIec103RelayTypeCollection mTypes = new AIec103RelayTypeCollection();
        #endregion

        #region Private Members
        private bool m_bIec103BridgeState;
        private bool m_bComnunicationLock;
        private static Iec103CallbackManager callbackMan = Iec103CallbackManager.Instance;
        #endregion

        #region Private Fields
        /// <summary>
        /// Define driver instance.
        /// </summary>
        private static DriverManager mDriverInstance;
        /// <summary>
        /// Define a command control instance. This object is responsible for all commands execution.
        /// </summary>
        private AIec103CommandControl m_pCommandControl;

        /// <summary>
        /// Define instance for error list wrapper, responsible for inserting error events into device's event logs.
        /// </summary>
        private AIec103ErrorListWrapper m_pErrorListWrapper;
        /// <summary>
        /// Date format used in event logs.
        /// </summary>
        private static string mDateFormatInEventLogs;
        /// <summary>
        /// UI Language.
        /// </summary>
        private string m_strLanguage;

        #endregion

        /// <summary>
        /// A private Constructor prevents any other class from instantiating.
		/// Initializes lists of supported protocols and proxies.
        /// </summary>
        private DriverManager()
        {
            // The list fields are static and are filled here, so they are populated only once
            // through GetInstance. Another construction path would add duplicate entries.
            m_strLanguage = "en-GB";
            m_pCommandControl = null;
            m_bComnunicationLock = false;
            // Add used Connection Proxies
            mProxiesList.Add(new Iec103SerialConnectionProxyFactory());
            mProxiesList.Add(new Iec103EthernetConnectionProxyFactory());
            mProxiesList.Add(new Iec103ModemConnectionProxyFactory());
            mProxiesList.Add(new Iec103ParallelConnectionProxyFactory());
            mProxiesList.Add(new Iec103S30SerialConnectionProxyFactory());
            mProxiesList.Add(new Iec103S30ModemConnectionProxyFactory());
            // Add Device Proxy
            mProxiesList.Add(new Iec103DeviceProxyFactory());
            mProxiesList.Add(new Iec103DevicePortProxyFactory());
            // Add Special Proxies
            mProxiesList.Add(new Iec103BTCFolderProxyFactory());
            mProxiesList.Add(new Iec103LogFolderProxyFactory());
            mProxiesList.Add(new Iec103S30DailyLogsFolderProxyFactory());
            mProxiesList.Add(new Iec103S30DataExchangeFolderProxyFactory());
            mProxiesList.Add(new Iec103S30DisturbanceRecordsFolderProxyFactory());
            mProxiesList.Add(new Iec103S30FilesFolderProxyFactory());
            mProxiesList.Add(new Iec103S30InnerDisturbanceRecordsFolderProxyFactory());
            mProxiesList.Add(new Iec103S30StationFolderProxyFactory());
            // Add Protocol
            mProtocolsList.Add(3);
        }

		#region IDriverManager Members
		
		public virtual System.Boolean SetupConnection( IConnectionParameters connParameters, IntPtr connTunnelHandle)
		{
			return false;
		}

		/// <summary>
		/// Make sure only one object of this class is created - singleton pattern.
		/// </summary>
		/// <returns>New or existing object of this class.</returns>
		public static DriverManager GetInstance()
		{
			// Double-checked creation: the second null test stops two threads that both saw null
			// from each building an instance.
			if (null == mDriverInstance)
			{
				// Add lock to prevent creation of the new object by parallel threads
				Monitor.Enter(mSyncLock);
				if (null == mDriverInstance)
				{
					mDriverInstance = new DriverManager();
				}
				// If the constructor throws, Exit is never reached and the lock stays held.
				Monitor.Exit(mSyncLock);
			}

			return mDriverInstance;
		}

		/// <summary>
		/// Returns a collection of file types.
		/// </summary>
		/// <returns>Collection of IRelayType objects.</returns>
		public virtual ARelayTypeCollection GetRelayTypes(int feature)
		{
			if (1 == feature)
			{
				return mTypes;
			}
			else
			{
				return null;
			}
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// Returns all supported element proxies.
		/// </summary>
		public virtual ReadOnlyCollection<Studio.Data.Library.IElementProxyFactory> ProxyFactories
		{
			get
			{
				return mProxiesList.AsReadOnly();
			}
		}

		public virtual Boolean IsDNP3Supported
		{
			get
			{
				return false;
			}
		}
	
		/// <summary>
		/// Data model directory.
		/// </summary>
		public virtual String DataModelDirectory
		{
			get
			{
				return GetDMDir();
			}
		}

		/// <summary>
		/// Returns the state of the bridge reported by this driver.
		/// </summary>
		/// <returns>Always true.</returns>
		public virtual bool IsBridgeInitialized
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// It indicates whether a driver is a general-purpose one or it is device-specific.	
		/// </summary>
		public virtual bool GeneralDriver
		{
			get
			{
				return true;
			}
		}
		#endregion

        #region Public Methods

        /// <summary>
        /// Initialize a new instance of the DriverManager class.
        /// </summary>
        /// <param name="windowHandle">Window handle.</param>
        public virtual void Initialize(ValueType windowHandle)
		{
			// The features are appended to a static list. m_bIec103BridgeState is cleared by
			// Shutdown, so a later Initialize adds the same features again.
			if (false == m_bIec103BridgeState)
			{
				bool bSuccess = InitIEC103Bridge(windowHandle);
        
				if (true == bSuccess)
				{					
					mFeaturesList.Add(1);
					mFeaturesList.Add(7);
					mFeaturesList.Add(5);
					mFeaturesList.Add(8);
					mFeaturesList.Add(2);
					mFeaturesList.Add(10);

					mFeaturesList.Add(18);
					mFeaturesList.Add(19);
					mFeaturesList.Add(16);
					mFeaturesList.Add(17);
					mFeaturesList.Add(15);
					mFeaturesList.Add(20);
				}

				// Types are loaded even when bridge initialization failed; in that case only the
				// feature list stays empty.
				mTypes.Load();
			}
		}

		/// <summary>
		/// Perform the cleanup required before unloading the driver.
		/// </summary>
		public virtual void Shutdown()
		{
			IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.ShutBridge();
			AIec103FileDll.Iec103ShutBridge();
			// The bridge flag is cleared before the types are cleared, so IsFeatureSupported
			// returns false from this point on.
			m_bIec103BridgeState = false;
			// save/destroy types.
			mTypes.Clear( );
		}

		/// <summary>
		/// Analyzes the device.
		/// </summary>
		/// <param name="device">The device to analyze.</param>
		public virtual void AnalyzeDeviceFeatures(DataDevice device)
		{
		}

		/// <summary>
		/// Prepares file folders for a specific device port.
		/// </summary>
		/// <param name="port">Device port.</param>
		/// <returns>Requested folders.</returns>
		public virtual ReadOnlyCollection<DataFileFolder> PrepareDevicePortFolders(DataDevicePort port)
		{
			// port.Parent must be a DataDevice here. Any other parent type gives null, and reading
			// IsS30Device then throws.
			if ((port.Parent as DataDevice).IsS30Device)
			{
				return PrepareDevicePortFoldersForS30Device(port);
			}
			else
			{
				return PrepareDevicePortFoldersForRegularDevice(port);
			}
		}

		/// <summary>
		/// Updates file folders for a specific device port.
		/// </summary>
		/// <param name="port">Device port.</param>
		/// <returns>Requested folders.</returns>
		public virtual ReadOnlyCollection<DataFileFolder> UpdateDevicePortFolders(DataDevicePort port)
		{
			if (null == port) 
			{ 
				return null; 
			}
			
			DataDevice device = port.Parent as DataDevice;
			if (null == device) 
			{ 
				return null; 
			}
			
			if(null == port.Elements)
			{
				return null;
			}
			
			List<DataFileFolder> updatedFolders = new List<DataFileFolder>();

			DataFileFolder folder = null;

			foreach (IElement e in port.Elements)
			{
				folder = e as DataFileFolder;
				if (null != folder)
				{
					if (folder.FolderTypeId == (int)FileFolderEnum.Setting)
					{
						string file = GetSpecyficSettingsExtension(device.Type);

						// The extension is only prepended when the filter does not already contain
						// it, so repeated updates do not duplicate it. Example: "*.k3v" and
						// "*.xml" give "*.k3v;*.xml".
						if ((false == String.IsNullOrEmpty(file)) && (false == folder.Filter.Contains(file)))
						{
							// update extensions
							folder.Filter = String.Format("{0};{1}", file, folder.Filter);
							updatedFolders.Add(folder);
						}
					}
				}
			}
			// Returns only the folders whose filter was changed; the list is empty when nothing
			// changed.
			return updatedFolders.AsReadOnly();
		}

		/// <summary>
		/// Create a file on the hard drive.
		/// </summary>
		/// <param name="path">Full path to the file.</param>
		/// <param name="device">File device.</param>
		/// <param name="type">File folder type.</param>
		/// <returns>New file wrapper.</returns>
		public virtual object CreateFile(string path, DataDevice device, FileFolderEnum type)
		{
			switch (((int)type))
			{
				case ((int)FileFolderEnum.Setting):
					return CreateSettingsFile(path, device);
				case ((int)FileFolderEnum.Menu):
					return CreateMenuFile(path, device);
				case ((int)FileFolderEnum.BTC):
					return CreateBTCFile(path, device);
				case ((int)FileFolderEnum.Readout):
					return CreateReadout(path, device);
				default:
					break;
			}
		
			// throw an exception for unimplemented feature type
			throw new Exception(String.Format("Not implemented. FileFolderType: {0}. Device: {1}.", type, device.ToString()));
		}

		public virtual string[] GetIcdFiles(string path, DataDevice device, FileFolderEnum type)
		{
			return null;
		}

		/// <summary>
		/// Returns file wrapper.
		/// </summary>
		/// <param name="path">Full path to the file.</param>
		/// <param name="device">File device.</param>
		/// <param name="type">File folder type.</param>
		/// <param name="fileExits">True - file exists. This parameter shouldbe set to true only in the following case - the file already exists on disk, and a new file object must be created on it, that will be different from the one returned by the CreateFile, as the new object will provide access to the existing file contents.</param>
		/// <returns>File object or null if feature is not supported or if file doesn't exist (if fileExits has a "true" value.)</returns>
		public virtual object GetFileWrapper(string path, DataDevice device, FileFolderEnum type, bool fileExits)
		{
			// When fileExits is true and the path is missing, null is returned before the type is
			// looked at. When it is false, no disk check is made.
			if (true == fileExits)
			{
				if (false == System.IO.File.Exists(path))
				{
					return null;
				}
			}

			switch (((int)type))
			{
				case ((int)FileFolderEnum.Setting):
					AIec103FileByDotNet file = new AIec103FileByDotNet();
					file.FilePath = Path.GetDirectoryName(path);
					file.FileName = Path.GetFileName(path);
					return file;
				case ((int)FileFolderEnum.DisturbanceRecord):
				case ((int)FileFolderEnum.S30InnerDisturbanceRecordFolder):
				case ((int)FileFolderEnum.S30InnerFileRecord):
					AIec103DRFile drFile = new AIec103DRFile();					
					drFile.FileName = Path.GetFileName(path);
					drFile.FilePath = Path.GetDirectoryName(path);
					return drFile;
				case ((int)FileFolderEnum.Menu):
					IEC103DotNetDriver.File.Iec103.Iec103MTEFile menufile = new IEC103DotNetDriver.File.Iec103.Iec103MTEFile();					
					menufile.FileName = Path.GetFileName(path);
					menufile.FilePath = Path.GetDirectoryName(path);
					return menufile;
				default:
					break;
			}
			return null;
		}

		#endregion

		#region IDriverManager Properties

		/// <summary>
		/// Check if IEC103Bridge library is Initialized.
		/// </summary>
		public bool IEC103BridgeInitialized
		{
			get
			{
				return m_bIec103BridgeState;
			}
		}

		#endregion

		#region Private Methods

		/// <summary>
		/// Prepares file folders for a port of an S30 device.
		/// </summary>
		/// <param name="port">Device port.</param>
		/// <returns>Requested folders.</returns>
		private ReadOnlyCollection<DataFileFolder> PrepareDevicePortFoldersForS30Device(DataDevicePort port)
		{
			List<int> existingTypes = new List<int>();

			if (null != port.Elements)
			{
				foreach (IElement e in port.Elements)
				{
					DataFileFolder existingFolder = e as DataFileFolder;
					if (null != existingFolder)
					{
						existingTypes.Add(existingFolder.FolderTypeId);
					}
				}
			}

			List<DataFileFolder> folders = new List<DataFileFolder>();
			DataFileFolder filesBranch = null;

			// The three inner S30 folders are created only together with a new files branch. If
			// the branch already exists, none of them is added, even if some are missing.
			if (false == existingTypes.Contains((int)FileFolderEnum.S30FilesBranch))
			{
				filesBranch = new DataFileFolder(-1L, (int)FileFolderEnum.S30FilesBranch, String.Empty, String.Empty, String.Empty, "*.*", port);
				folders.Add(filesBranch);
			}

			if (null != filesBranch)
			{
				folders.Add(new DataFileFolder(-1L, (int)FileFolderEnum.S30DailyLogFolder, String.Empty, String.Empty, String.Empty, "*.*", filesBranch));
				folders.Add(new DataFileFolder(-1L, (int)FileFolderEnum.S30DataExchangeFolder, String.Empty, String.Empty, String.Empty, "*.*", filesBranch));
				folders.Add(new DataFileFolder(-1L, (int)FileFolderEnum.S30InnerDisturbanceRecordFolder, String.Empty, String.Empty, String.Empty, "*.*", filesBranch));
			}

			// The disturbance record folder hangs directly under the port, not under the files
			// branch.
			if (false == existingTypes.Contains((int)FileFolderEnum.S30DisturbanceRecordFolder))
			{
				folders.Add(new DataFileFolder(-1L, (int)FileFolderEnum.S30DisturbanceRecordFolder, String.Empty, String.Empty, String.Empty, "*.*", port));
			}

			return folders.AsReadOnly();
		}

		/// <summary>
		/// Passes the current UI language to the IEC103 bridge.
		/// </summary>
		private void SetUILanguage()
		{
			// Language id 0 stands for "en-GB" and any unlisted culture. The ids 1 to 4 must match
			// the order in the UILanguage setter.
			int languageId = 0;

			if (m_strLanguage.Equals("de-DE", StringComparison.InvariantCultureIgnoreCase))
			{
				languageId = 1;
			}
			else if (m_strLanguage.Equals("fr-FR", StringComparison.InvariantCultureIgnoreCase))
			{
				languageId = 2;
			}
			else if (m_strLanguage.Equals("ru-RU", StringComparison.InvariantCultureIgnoreCase))
			{
				languageId = 3;
			}
			else if (m_strLanguage.Equals("es-ES", StringComparison.InvariantCultureIgnoreCase))
			{
				languageId = 4;
			}

			// A non-zero result is logged only; the language is still recorded in m_strLanguage.
			int result = AIec103FileDll.Iec103SetUILanguage(languageId);
			if (result != 0)
			{
				System.Diagnostics.Debug.WriteLine(
					"Studio::Data::Driver::Iec103::DriverManager::SetUILanguage(): " +
					"AIec103FileDll::SetUILanguage() failed [" + result + "];");
				EventLogger.Instance.WriteError("Iec103Bridge language initialization failed.");
			}
		}

		/// <summary>
		/// Shut down IEC103 bridge.
		/// </summary>
		private void ShutDownIEC103Bridge()
		{
			IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.ShutBridge();
			AIec103FileDll.Iec103ShutBridge();
			m_bIec103BridgeState = false;
		}

		/// <summary>
		/// Create settings file.
		/// </summary>
		/// <param name="path">File and path</param>
		/// <param name="device">Device for which new file is created.</param>
		/// <returns>New file wrapper object.</returns>
		private object CreateSettingsFile(string path, DataDevice device)
		{
			AIec103File settingFile = new AIec103File();
			settingFile.Type = device.Type;
			settingFile.Model = device.Model;
			settingFile.Language = device.Language;
			settingFile.FileName = Path.GetFileName(path);
			settingFile.FilePath = Path.GetDirectoryName(path);

			// The header gets a model line only after Create succeeds, and the file is returned
			// only if Write also returns 0. Otherwise the method returns null.
			if (settingFile.Create() == 0)
			{
				// change description.
				settingFile.UserHeaderDescription = String.Format("Model: {0}{1}{2}", device.PresentedModel, Environment.NewLine, settingFile.UserHeaderDescription);
				// save new file.
				if (0 == settingFile.Write())
				{
					return settingFile;
				}
			}
			return null;
		}

		/// <summary>
		/// Create a menu file.
		/// </summary>
		/// <param name="path">Full path to the file.</param>
		/// <param name="device">Device for which new file is created.</param>
		/// <returns>New file wrapper object.</returns>
		private object CreateMenuFile(string path, DataDevice device)
		{
			IEC103DotNetDriver.File.Iec103.Iec103MTEFile mteFile = new IEC103DotNetDriver.File.Iec103.Iec103MTEFile();
			mteFile.FileName = Path.GetFileName(path);
			mteFile.FilePath = Path.GetDirectoryName(path);

			mteFile.Type = device.Type;
			mteFile.Model = device.Model;
			mteFile.Language = device.Language;

			if (mteFile.Create() == 0)
			{
				return mteFile;
			}
			return null;
		}

		/// <summary>
		/// Create a BTC file.
		/// </summary>
		/// <param name="path">Full path to the file.</param>
		/// <param name="device">Device for which new file is created.</param>
		/// <returns>New file wrapper object.</returns>
		private object CreateBTCFile(string path, DataDevice device)
		{
			AIec103BTCFile btcFile = new AIec103BTCFile();
			btcFile.Type = device.Type;
			btcFile.Model = device.Model;
			btcFile.Language = device.Language;
			btcFile.FileName = Path.GetFileName(path);
			btcFile.FilePath = Path.GetDirectoryName(path);

			if (btcFile.CreateNewFile() == 0)
			{
				return btcFile;
			}
			return null;
		}

		/// <summary>
		/// Create a disturbance record file.
		/// </summary>
		/// <param name="path">Full path to the file.</param>
		/// <param name="device">Device for which new file is created.</param>
		/// <returns>New file wrapper object.</returns>
		private object CreateReadout(string path, DataDevice device)
		{
			AIec103ReadoutFile drFile = new AIec103ReadoutFile();
			drFile.Type = device.Type;
			drFile.Model = device.Model;
			drFile.Language = device.Language;
			drFile.FileName = Path.GetFileName(path);
			drFile.FilePath = Path.GetDirectoryName(path);

			if (drFile.Create() == 0)
			{
				return drFile;
			}
			return null;
		}

		/// <summary>
		/// Passes the translations retrieved from the bridge to the .NET driver.
		/// </summary>
		/// <param name="ids">Translation ids.</param>
		/// <param name="translationTable">Translated strings.</param>
		/// <param name="size">Number of translations.</param>
		/// <param name="maxStringLength">Maximum length of a single translation.</param>
		private unsafe void PassTranslations(uint* ids, sbyte** translationTable, int size, int maxStringLength)
		{
			// A null table only produces a log entry; no translations are set.
			if (null == translationTable)
			{
				System.Diagnostics.Debug.WriteLine(
					"Studio::Data::Driver::Iec103::DriverManager::PassTranslations(): " +
					"AIec103FileDll::Iec103GetTranslations() translations truncated");
				EventLogger.Instance.WriteError("AIec103FileDll::Iec103GetTranslations() translations truncated");
			}
			else
			{
				Dictionary<uint, string> translations = new Dictionary<uint, string>();

				for (int i = 0; i < size; i++)
				{
					// Dictionary.Add throws on a duplicate id, and that exception propagates to
					// the catch in InitalizeDriverTranslations. Each string is read up to its
					// terminating zero byte.
					translations.Add(ids[i], new string(translationTable[i]));
				}

				System.Diagnostics.Debug.WriteLine(
					"Studio::Data::Driver::Iec103::DriverManager::PassTranslations(): " +
					"AIec103DotNetFileDll::SetTranslations - starting");
				IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.SetTranslations(translations);
				System.Diagnostics.Debug.WriteLine(
					"Studio::Data::Driver::Iec103::DriverManager::PassTranslations(): " +
					"AIec103DotNetFileDll::SetTranslations - translations set");
			}
		}

		#endregion


		#region IDriverManager Members - CommandControl

		/// <summary>
		/// Returns an instance of the command control.
		/// </summary>
		/// <param name="conn">Connection.</param>
		/// <returns>Command control.</returns>
		public virtual AbstractCommandControl GetCommandControl(IConnectionProxy conn)
		{
			// Every call builds a new control and replaces the stored one. Earlier callers keep
			// their own instance.
			AIec103CommandControl tmpCommandControl =  new AIec103CommandControl(conn);
			m_pCommandControl = tmpCommandControl;
			return tmpCommandControl;
		}

		#endregion

		#region IDriverManager Members - ErrorListWrapper

		/// <summary>
		/// Returns an instance of the Error List Wrapper.
		/// </summary>
		/// <param name="eSource">Error source.</param>
		/// <returns>Error List Wrapper.</returns>
		public virtual AErrorListWrapper GetErrorListWrapper(AErrorListWrapper.ErrorListSource eSource)
		{
			// The wrapper is created once. eSource on later calls is ignored, and the first
			// caller's source is kept.
			if (null == m_pErrorListWrapper)
			{
				m_pErrorListWrapper = new AIec103ErrorListWrapper(eSource);
			}
			return m_pErrorListWrapper;
		}

		/// <summary>
		/// Descibes if communication with the device is blocked - for example when contol action is executed.
		/// In that case automatic transfer of events should be blocked. Due to, conflict in execution of S30 commands.
		/// Property is mostly used S30 protocol.
		/// </summary>
		public virtual bool CommunicationLock
		{
			get
			{
				return m_bComnunicationLock;
			}
			set
			{
				m_bComnunicationLock = value;
			}
		}

		#endregion

		#region IDriverManager Members - Directories

		/// <summary>
		/// Storage directory.
		/// </summary>
		public virtual string StorageDirectory
		{
			set
			{
				// The assigned value is not stored; setting this property only triggers
				// ReInitialize.
				ReInitialize();
			}
		}

		#endregion

		#region IDriverManager Members - Misc.

		/// <summary>
		/// UI Language.
		/// </summary>
		public virtual string UILanguage
		{
			set
			{
				// A null or empty value is ignored: the language and translations stay as they
				// are.
				if (false == String.IsNullOrEmpty(value))
				{
					// Any value other than the four listed cultures falls back to "en-GB", which
					// maps to bridge language id 0.
					string lang = "en-GB";

					if (value.Equals("de-DE", StringComparison.InvariantCultureIgnoreCase) || value.Equals("fr-FR", StringComparison.InvariantCultureIgnoreCase)
						|| value.Equals("ru-RU", StringComparison.InvariantCultureIgnoreCase) || value.Equals("es-ES", StringComparison.InvariantCultureIgnoreCase))
					{
						lang = value;
					}

					// SetUILanguage is only called when the normalized language changes, but
					// translations are reloaded on every non-empty assignment.
					if (false == m_strLanguage.Equals(lang, StringComparison.InvariantCultureIgnoreCase))
					{
						m_strLanguage = lang;
						SetUILanguage();
					}

					InitalizeDriverTranslations();
				}
			}
		}

		private unsafe void InitalizeDriverTranslations()
		{
			int translationsCount = 0;
			
			uint* translationIds = null;
			sbyte** translationTable = null;

			// Each translation buffer is this many bytes. The same value is passed to the bridge
			// as the maximum string length, so the two must stay equal.
			const int MAX_STRING_LENGTH = 4096;

			try
			{
				//
				// Fetch the translation ids/ keys
				//
				// These are the message keys that we'll be translating.
				uint[] translationKeys = IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.GetIdsForRequiredTranslations();

				// How many keys do we have? We'll need this later.
				translationsCount = translationKeys.Length;

				// Allocate memory to store all the IDs and the corresponding translations
				translationIds = (uint*)Marshal.AllocHGlobal(translationsCount * sizeof(uint));
				translationTable = (sbyte**)Marshal.AllocHGlobal(translationsCount * sizeof(sbyte*));

				// We need to assign some buffer space to each string. These buffers will be populated with the
				//translations from unmanaged land.
				for (int i = 0; i < translationsCount; i++)
				{
					// Each slot gets its own unmanaged buffer. The finally block frees these first
					// and the pointer table last.
					sbyte* tmpstr = (sbyte*)Marshal.AllocHGlobal(MAX_STRING_LENGTH);
					translationTable[i] = tmpstr;
				}

				// Pass the message ids to be translated to the translationIds pointer
				for (int n = 0; n < translationsCount; n++)
					translationIds[n] = translationKeys[n];

				//
				// Get the Translations from unmanaged land
				//
				// We're sending in the id's that need to be translated and some buffer space where the translations
				// should be placed. After the call the translationTable will be populated with the translations.
				int result = AIec103FileDll.Iec103GetTranslations(translationIds, (sbyte**)translationTable, translationsCount, MAX_STRING_LENGTH);

				// -300 counts as partial success: it is logged as an error, but the translations
				// are still passed on. Any other non-zero result is logged and no translations are
				// set.
				if (result != 0 && result != -300)	{
					System.Diagnostics.Debug.WriteLine(
						"Studio::Data::Driver::Iec103::DriverManager::InitalizeDriverTranslations(): " +
						"AIec103FileDll::Iec103GetTranslations() failed [" + result + "];");
					EventLogger.Instance.WriteError("AIec103FileDll::Iec103GetTranslations() failed [" + result + "];");
				}
				// -300 means translation table truncated
				else if(result == -300){
					// Handle translations retrieval truncation gracefully: As this not an error message, we'll allow
					// the system to work as expected.
					System.Diagnostics.Debug.WriteLine(
						"Studio::Data::Driver::Iec103::DriverManager::InitalizeDriverTranslations(): " +							
							"AIec103FileDll::Iec103GetTranslations() translations truncated [" + result + "];");
					EventLogger.Instance.WriteError("AIec103FileDll::Iec103GetTranslations() translations truncated [" + result + "];");
					PassTranslations(translationIds, translationTable, translationsCount, MAX_STRING_LENGTH);
				}
				else{
					PassTranslations(translationIds, translationTable, translationsCount, MAX_STRING_LENGTH);				
				}
				
			}
			catch(Exception ex)
			{
				System.Diagnostics.Debug.WriteLine(
					"Studio::Data::Driver::Iec103::DriverManager::InitalizeDriverTranslations(): " +
					"InitalizeDriverTranslations() failed.");
				System.Diagnostics.Debug.WriteLine(
					"Studio::Data::Driver::Iec103::DriverManager::InitalizeDriverTranslations(): " +
					ex.Message);
			}
			finally
			{
				//
				//Deallocate the memory
				//
				// Note how we deallocate the buffers containing the strings first and the buffer for the pointers last
				try
				{
					Marshal.FreeHGlobal((IntPtr)translationIds);
					translationIds = null;
					// If an allocation above threw partway through, translationsCount may already
					// be set while the table is null or only partly filled. Any exception raised
					// while freeing is caught and logged by the surrounding try.
					for (int i = 0; i < translationsCount; i++)
						Marshal.FreeHGlobal((IntPtr)translationTable[i]);
					Marshal.FreeHGlobal((IntPtr)translationTable);
					translationTable = null;
				}
				catch(Exception ex)
				{
					System.Diagnostics.Debug.WriteLine(
						"Studio::Data::Driver::Iec103::DriverManager::InitalizeDriverTranslations(): " +
						"InitalizeDriverTranslations() - error while dealocating memory.");
					System.Diagnostics.Debug.WriteLine(
						"Studio::Data::Driver::Iec103::DriverManager::InitalizeDriverTranslations(): " +
						ex.Message);
				}
			}

		}

		/// <summary>
		/// Date format in Event logs.
		/// </summary>
		public virtual string DateFormatInEventLogs
		{
			set
			{				
				mDateFormatInEventLogs = value;
			}
		}

		#endregion

		#region IDriverManager Members

		/// <summary>
		/// Return protocols supported by the driver.
		/// </summary>
		public virtual int[] ProtocolTypes
		{
			get
			{
				return mProtocolsList.ToArray();
			}
		}

		/// <summary>
		/// Reurteve all features that are supported by a specyfic protocol type that
		/// can be used by connection manager.
		/// </summary>
		/// <param name="protocol">Type of the protocol</param>
		/// <returns>List of support features.</returns>
		public virtual int[] GetSupportedFeatures(int protocol)
		{
			// Only protocol 3, the one registered in the constructor, has features. The list stays
			// empty until bridge initialization succeeds.
			if (3 == protocol)
			{
				return mFeaturesList.ToArray();
			}

			return null;
		}

		/// <summary>
		/// Returns name of the IEC103 protocol.
		/// </summary>
		/// <returns>Protocol name.</returns>
		public virtual string GetProtocolName()
		{
			return GetProtocolName(3);
		}

		/// <summary>
		/// Returns name of specific protocol.
		/// </summary>
		/// <param name="protocol">Protocol type ID.</param>
		/// <returns>Equals to "IEC870-5-103" for IEC103, otherwise - empty string.</returns>
		public virtual string GetProtocolName(int protocol)
		{
			if (3 == protocol)
			{
				return "IEC870-5-103";
			}
		
			return String.Empty;
		}

		public virtual string GetDataModelFullName(DataDevice device)
		{
			string name = String.Empty;

			if (null != device)
			{
				name = AIec103File.GetDataModelFullName(device.Type, device.Model, device.Language);
			}

			return name;
		}

		public virtual string GetDataModelSupplierName(DataDevice device)
		{
			string name = String.Empty;

			if (null != device)
			{
				name = AIec103File.GetDataModelSupplierName(device.Type, device.Model, device.Language);
			}
			
			return name;
		}

		public virtual string GetDataModelFullNameWithoutScan(DataDevice device)
		{
			if (null == device)
			{
				return String.Empty;
			}

			return AIec103File.GetDataModelFullNameWithoutScan(device.DataModel);
		}

		/// <summary>
		/// Checks whether the device model uses the IEC61850 Ed.2 protocol.
		/// </summary>
		/// <param name="deviceModel"></param>
		/// <returns></returns>
		public static Boolean IsIEC61850Ed2Protocol(string deviceModel)
		{
			if (false == String.IsNullOrEmpty(deviceModel))
			{
				int iDeviceModel = 0;
				// A model that cannot be parsed leaves iDeviceModel at 0, so the result is false.
				// Example: "670" gives true, "650" gives false.
				if (false == Int32.TryParse(deviceModel, out iDeviceModel))
				{
					System.Diagnostics.Debug.WriteLine(
						"Studio::Data::Driver::Iec103::DriverManager::IsIEC61850Ed2Protocol(): " +
						String.Format("IEC103Driver::IsIEC61850Ed2Protocol - Cannot convert {0} to integer.", deviceModel));
				}

				return (iDeviceModel >= 660);
			}	

			return false;
		}

		/// <summary>
		/// Checks whether the device model uses the IEC61850 protocol.
		/// </summary>
		/// <param name="deviceModel"></param>
		/// <returns></returns>
		public static Boolean IsIEC61850Protocol(string deviceModel)
		{
			if (false == String.IsNullOrEmpty(deviceModel))
			{
				int iDeviceModel = 0;
				// A parse failure gives 0 and therefore false. Any model from 660 up also passes
				// this check, because 660 is above 610.
				if (false == Int32.TryParse(deviceModel, out iDeviceModel))
				{
					System.Diagnostics.Debug.WriteLine(
						"Studio::Data::Driver::Iec103::DriverManager::IsIEC61850Protocol(): " +
						String.Format("IEC103Driver::IsIEC61850Protocol - Cannot convert {0} to integer", deviceModel));
				}

				return (iDeviceModel >= 610);
			}

			return false;
		}

		/// <summary>
		/// Check if a feature is supported.
		/// </summary>
		/// <param name="folder">File folder to check.</param>
		/// <param name="isTypeSupported">Is this type supported.</param>
		/// <param name="isModelSupported">Is this model supported.</param>
		/// <returns>true if feature is supported, false in any other case.</returns>
		public virtual Boolean IsFeatureSupported(DataFileFolder folder, Boolean isTypeSupported, Boolean isModelSupported)
		{
			// While the bridge is not initialized, every folder is reported as unsupported
			// whatever the two flags say.
			if (false == m_bIec103BridgeState)
			{
				return false;
			}

			// folder must not be null; FolderTypeId is read without a check.
			switch (folder.FolderTypeId)
			{
				case (int) FileFolderEnum.Setting :
				case (int)FileFolderEnum.DisturbanceRecord:
				case (int)FileFolderEnum.BTC:
				case (int)FileFolderEnum.Log:
				case (int)FileFolderEnum.Readout :
				case (int)FileFolderEnum.S30FilesBranch:
				case (int)FileFolderEnum.S30DisturbanceRecordFolder:
				case (int)FileFolderEnum.S30InnerDisturbanceRecordFolder:
				case (int)FileFolderEnum.S30DailyLogFolder:
				case (int)FileFolderEnum.S30DataExchangeFolder:
				case (int)FileFolderEnum.S30InnerFileRecord:					
					return (isTypeSupported && isModelSupported);
			}

			return false;
		}

		/// <summary>
		/// Perform file validation.
		/// </summary>
		/// <param name="file">File to check.</param>
		/// <param name="filePath">Current file folder file path.</param>
		/// <returns>true if file is supported, false otherwise.</returns>
		public virtual Boolean IsFileSupported(DataFile file, string filePath)
		{
			return true;
		}

		
		/// <summary>
		/// Return Specific Extensions for given Device and Folder Type.
		/// </summary>
		/// <param name="device">Device to work with.</param>
		/// <param name="type">Current File FolderType.</param>
		/// <returns>List of Specific file extensions if exist otherwise NULL.</returns>
		public virtual String[] GetSpecificExtensions ( DataDevice device, FileFolderEnum type )
		{
			List<string> lFile = new List<string>();
			String file;

			// Define AIec103File for a Setting Files
			if ( FileFolderEnum.Setting == type )
			{
				// device must not be null when type is Setting. Other types, and device types with
				// no pattern, return null rather than an empty array.
				file = GetSpecyficSettingsExtension(device.Type);
				if ( false == String.IsNullOrEmpty(file) )
				{
					lFile.Add(file);
					return lFile.ToArray();
				}
			}
			return null;
		}

		#endregion

		#region Specyfic extension

		/// Model letter at 2nd position - only these are supported
		private static readonly string Iec103ModelLettersOn2ndPosition = "dfkmpqrstuw";

		

		/// <summary>
		/// Make a specyfic extension for the settings folder.
		/// </summary>
		/// <param name="deviceType">Relay type.</param>
		/// <returns>String consisting of the file extension.</returns>
		private string GetSpecyficSettingsExtension(string deviceType)
		{
			if (String.IsNullOrEmpty(deviceType))
			{
				return null;
			}

			// Inner spaces are removed as well as outer ones, so "P K43" is read the same as
			// "PK43".
			deviceType = deviceType.Trim();
			deviceType = deviceType.Replace(" ", "");

			char[] arDevType = deviceType.ToLower().ToCharArray();

			char model_letter_on_second_place = '?';
			char version_on_fourth_place = '?';
			int pos = 0;
			char ch;

			// A type shorter than four characters leaves the loop without returning a pattern and
			// falls through to the null below.
			for (int i = 0; i < arDevType.Length; i++)
			{
				ch = arDevType[i];

				// reject non-alphanumeric characters
				if (false == Char.IsLetterOrDigit(ch))
				{			
					return null;
				}
			
				// check first character
				if (0 == pos)
				{
					// The first character must be 'p' or 'c', compared after lowercasing, so "P"
					// and "C" are accepted too.
					if ((ch != 'p') && (ch != 'c'))
					{
						return null;
					}
				}

				// collect 2nd character
				if (1 == pos)
				{
					string strCh = ch.ToString();
					if (Iec103ModelLettersOn2ndPosition.Contains(strCh) == false)
					{
						return null;
					}

					model_letter_on_second_place = ch;
				}

				// collect 4th character
				if (3 == pos)
				{
					// The third character is only checked for being a letter or digit; the fourth
					// must be a digit.
					if (false == Char.IsDigit(ch))
					{
						return null;
					}

					version_on_fourth_place = ch;					
				}

				// count a character
				pos ++;
			
				// stop counting at the critical letter
				if (pos >= 4)
				{
					// Returns once four characters have been read, so characters past the fourth
					// are never checked. Example: "P 14 3 D" is trimmed and stripped of spaces to
					// "p143d", lowercased, and yields "*.413v"... correction: the second character
					// is '1', which is not in the allowed letters, so null. For "pk43x" the result
					// is "*.k3v" (second character 'k', fourth character '3').
					return string.Format("*.{0}{1}v", model_letter_on_second_place, version_on_fourth_place);
				}
			}

			return null;
		}

		#endregion

		public virtual string GetExpectedDataModelFilename(string devicename)
		{
			string regex = String.Empty;

			// Build a pattern that accepts any word character at the 7th position
			// of the expected data model file name.

			string tmpDeviceName = AIec103File.GetExpectedDataModelFilename(devicename);

			if (false == String.IsNullOrEmpty(tmpDeviceName))
			{
				// At least 12 characters are required before Substring(0, 6) and Substring(7, ...)
				// are taken; the seventh character (index 6) is replaced by "\w". Example:
				// "abcdefXghi.j" gives "^abcdef\wghi\.j$".
				if (tmpDeviceName.Length >= 12)
				{
					StringBuilder sb = new StringBuilder();
					sb.Append("^");
					sb.Append(tmpDeviceName.Substring(0, 6));
					sb.Append("\\w");
					sb.Append(tmpDeviceName.Substring(7, tmpDeviceName.Length - 7));
					sb.Append("$");

					regex = sb.ToString();
					// Dots are escaped only after the anchors and "\w" are in place. No other
					// regex metacharacters are escaped.
					regex = regex.Replace(".", "\\.");
				}
			}

			// Returns an empty string when the name from AIec103File is null, empty or shorter
			// than 12 characters.
			return regex;
		}
	}
}
