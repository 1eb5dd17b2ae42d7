using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Threading;
using Melrovex.Globalization;
using Studio.Data.Driver.File;
using Studio.Data.Library;
using Studio.Data.Library.Device.Command;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.Logger;

namespace Studio.Data.Driver.Iec103.ExtendedPlatform
{
	public class DriverManager : IDriverManager
	{
		#region Private Data

		/// <summary>
		/// Static lock shared by all threads for the double-checked creation in GetInstance.
		/// </summary>
		private static readonly object mSyncLock = new object();
		private bool m_bIec103ExtendedPlatformCOMsInitialized; /**< States whether extended platform is initiaized or not */
		private bool m_bComnunicationLock; /**< State whether communication is lock or not */

		private static DriverManager mDriverInstance;                 /// driver instance.
		private static readonly List<IElementProxyFactory> mProxiesList = new List<IElementProxyFactory>();
		private static readonly List<int> mFeaturesList = new List<int>();
		private static readonly List<int> mProtocolsList = new List<int>();
		private static string mDateFormatInEventLogs = null;
		private string m_strLanguage; /*< User interface language */

		/// Protocol identifier used by the connection proxies
		private const int Iec103ProtocolId = 3;

		/// <summary>
		/// Letters allowed in the second character of a device type. They are compared after the
		/// type has been lowered.
		/// </summary>
		private static readonly string Iec103ModelLettersOn2ndPosition = "dfkmpqrstuw";
		
		#endregion

		#region IDriverManager Member

		/// <see cref="IDriverManager"/>
		public virtual bool SetupConnection(IConnectionParameters connParameters, System.IntPtr connTunnelHandle) { return false; }

		/// <summary>
		/// Returns the only instance of DriverManager (singleton pattern).
		/// </summary>
		/// <returns>The instance of DriverManager.</returns>
		public static DriverManager GetInstance()
		{
			if (null == mDriverInstance)
			{
				// The field is tested again under the lock, so two threads that both passed the
				// first check still create only one instance.
				Monitor.Enter(mSyncLock);
				if (null == mDriverInstance)
				{
					mDriverInstance = new DriverManager();
				}
				// Monitor.Exit is not in a finally block. If the constructor throws, the lock is
				// never released.
				Monitor.Exit(mSyncLock);
			}
			return mDriverInstance;
		}

		/// <see cref="IDriverManager"/>
		public virtual ARelayTypeCollection GetRelayTypes(int feature)
		{
			return null;
		}

		/// <see cref="IDriverManager"/>
		public virtual ReadOnlyCollection<IElementProxyFactory> ProxyFactories
		{
			get
			{
				return mProxiesList.AsReadOnly();
			}
		}
		
		/// <see cref="IDriverManager"/>
		public virtual bool IsDNP3Supported
		{
			get { return false; }
		}


		/// <see cref="IDriverManager"/>
		public virtual string DataModelDirectory
		{
			get { return string.Empty; }
		}

		/// <see cref="IDriverManager"/>
		public virtual bool IsBridgeInitialized
		{
			get { return true; }
		}


		/// <see cref="IDriverManager"/>
		public virtual bool GeneralDriver
		{
			get { return false; }
		}

		/// <see cref="IDriverManager"/>
		public virtual void Initialize(ValueType windowHandle)
		{
			if (!Iec103ExtPlatform.Initialize())
			{
				Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::DriverManager::Initialize(): " + 
					"Iec103ExtendedPlatform::Initialize() failed.");
				EventLogger.Instance.WriteError("Iec-103 Extended Platform initialization failed.");
			}
		}

		/// <see cref="IDriverManager"/>
		public virtual void ReInitialize()
		{
			// The platform is uninitialized first so that Initialize starts from a clean state. A
			// failure is only logged, not returned.
			Iec103ExtPlatform.Uninitialize();

			if (!Iec103ExtPlatform.Initialize())
			{
				Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::DriverManager::ReInitialize(): " +
					"Iec103ExtendedPlatform::Initialize() failed.");
				EventLogger.Instance.WriteError("Iec-103 Extended Platform initialization failed.");
			}

		}

		/// <see cref="IDriverManager"/>
		public virtual void Shutdown()
		{
			Iec103ExtPlatform.Uninitialize();
		}


		/// <see cref="IDriverManager"/>
		public virtual void AnalyzeDeviceFeatures(DataDevice device)
		{}

		/// <see cref="IDriverManager"/>
		public virtual ReadOnlyCollection<DataFileFolder> PrepareDevicePortFolders(DataDevicePort port)
		{
			List<DataFileFolder> portFolders = new List<DataFileFolder>();

			// no more settings files for Iec103 protocol
			return portFolders.AsReadOnly();
		}

		/// <see cref="IDriverManager"/>
		public virtual ReadOnlyCollection<DataFileFolder> UpdateDevicePortFolders(DataDevicePort port)
		{
			if (port == null)
				return null;

			DataDevice device = port.Parent as DataDevice;
			if (device == null)
				return null;

			if (port.Elements == null)
				return null;

			List<DataFileFolder> updatedFolders = new List<DataFileFolder>();
			foreach (IElement item in port.Elements)
			{
				DataFileFolder dataFileFolder = item as DataFileFolder;
				if (dataFileFolder == null)
					continue;

				if (dataFileFolder.FolderTypeId == (int)FileFolderEnum.DeviceGeneratedSettings)
				{
					string fileExtension = GetSpecyficSettingsExtension(device.Type);
					// The extension is added only once. Running this again on the same folder
					// changes nothing and returns an empty list.
					if (!string.IsNullOrEmpty(fileExtension) && !dataFileFolder.Filter.Contains(fileExtension))
					{
						// The device extension is put before the existing filter, for example
						// "*.k5v;*.txt".
						dataFileFolder.Filter = string.Format("{0};{1}", fileExtension, dataFileFolder.Filter);
						updatedFolders.Add(dataFileFolder);
					}
				}
			}
			return updatedFolders.AsReadOnly();
		}


		/// <see cref="IDriverManager"/>
		public virtual object CreateFile(string path, DataDevice device, FileFolderEnum type, string icdFile)
		{
			return CreateFile(path, device, type);
		}

		/// <see cref="IDriverManager"/>
		public virtual object CreateFile(string path, DataDevice device, FileFolderEnum type)
		{
			switch (type)
			{
				case FileFolderEnum.DeviceGeneratedSettings:
					return null;
				case FileFolderEnum.StudioGeneratedBtc:
					return null;
				case FileFolderEnum.DeviceOut:
					return null;
				default:
					// device.ToString() is called while building the message, so a null device
					// throws NullReferenceException here instead of this exception.
					throw (new Exception(string.Format("Not implemented. FileFolderType: {0}. Device: {1}.", type, device.ToString())));
			}
		}

		/// <see cref="IDriverManager"/>
		public virtual string[] GetIcdFiles(string path, DataDevice device, FileFolderEnum type)
		{
			return null;
		}

		/// <see cref="IDriverManager"/>
		public virtual object GetFileWrapper(string path, DataDevice device, FileFolderEnum type, bool fileExits)
		{
			return null;
		}

		/// <summary>
		/// Is the Iec103 COM port initialised and operational?
		/// </summary>
		public bool IEC103ExtendedPlatformCOMsInitialized
		{
			get { return m_bIec103ExtendedPlatformCOMsInitialized; }
		}

		/// <see cref="IDriverManager"/>
		public virtual AbstractCommandControl GetCommandControl(IConnectionProxy conn)
		{
			return null;
		}

		/// <see cref="IDriverManager"/>
		public virtual AErrorListWrapper GetErrorListWrapper(AErrorListWrapper.ErrorListSource eSource)
		{
			return null;
		}

		/// <see cref="IDriverManager"/>
		public virtual bool CommunicationLock
		{
			get { return m_bComnunicationLock; }
			set { m_bComnunicationLock = value; }
		}

		/// <see cref="IDriverManager"/>
		public virtual string StorageDirectory
		{
			// The value given is ignored. Any assignment only re-initializes the platform.
			set { ReInitialize(); }
		}

		/// <see cref="IDriverManager"/>
		public virtual string UILanguage
		{
			set
			{
				if (!String.IsNullOrEmpty(value))
				{      
					// Any language not in the list below falls back to "en-GB". Null or empty
					// input is ignored.
					string strLanguage = "en-GB";

					if (value.Equals("de-DE", StringComparison.InvariantCultureIgnoreCase) ||
						value.Equals("fr-FR", StringComparison.InvariantCultureIgnoreCase) ||
						value.Equals("ru-RU", StringComparison.InvariantCultureIgnoreCase) ||
						value.Equals("es-ES", StringComparison.InvariantCultureIgnoreCase))
					{
						strLanguage = value;
					}

					// SetUILanguage runs only when the language actually changes, compared without
					// regard to case.
					if (!m_strLanguage.Equals(strLanguage, StringComparison.InvariantCultureIgnoreCase))
					{
						m_strLanguage = strLanguage;
						SetUILanguage();
					}
				}
			}
		}

		/// <see cref="IDriverManager"/>
		public virtual string DateFormatInEventLogs
		{
			set { mDateFormatInEventLogs = value; }
		}



		/// <see cref="IDriverManager"/>
		public virtual int[] ProtocolTypes
		{
			get { return mProtocolsList.ToArray(); }
		}

		/// <see cref="IDriverManager"/>
		public virtual int[] GetSupportedFeatures(int protocol)
		{
			if (protocol == Iec103ProtocolId)
			{
				// mFeaturesList is never filled in the code shown, so this returns an empty array.
				return mFeaturesList.ToArray();
			}

			return null;
		}

		public virtual string GetProtocolName()
		{
			return GetProtocolName(Iec103ProtocolId);
		}

		/// <see cref="IDriverManager"/>
		public virtual string GetProtocolName(int protocol)
		{
			if (protocol == Iec103ProtocolId)
			{
				return "IEC870-5-103";
			}

			return string.Empty;
		}

		/// <see cref="IDriverManager"/>
		public virtual string GetDataModelFullName(DataDevice device)
		{
			return string.Empty;
		}

		/// <see cref="IDriverManager"/>
		public virtual string GetDataModelSupplierName(DataDevice device)
		{
			return string.Empty;
		}

		/// <see cref="IDriverManager"/>
		public virtual string GetDataModelFullNameWithoutScan(DataDevice device)
		{
			return string.Empty;
		}


		/// <see cref="IDriverManager"/>
		public virtual bool IsFeatureSupported(DataFileFolder folder, bool isTypeSupported, bool isModelSupported)
		{
			return false;
		}


		/// <see cref="IDriverManager"/>
		public virtual bool IsFileSupported(DataFile file, string filePath)
		{
			return true;
		}

		/// <see cref="IDriverManager"/>
		public virtual string[] GetSpecificExtensions(DataDevice device, FileFolderEnum type)
		{
			if (type == FileFolderEnum.DeviceGeneratedSettings)
			{
				string sExt = GetSpecyficSettingsExtension(device.Type);
				if (!string.IsNullOrEmpty(sExt))
				{
					List<string> extensions = new List<string>();
					extensions.Add(sExt);
					return extensions.ToArray();
				}
			}
			return null;
		}

		/// <see cref="IDriverManager"/>
		public virtual string GetExpectedDataModelFilename(string devicename)
		{
			return string.Empty;
		}

		#endregion

		#region Private Methods

		/// <summary>
		/// Private so GetInstance is the only way to build a DriverManager. The lists are static,
		/// so creating it twice would register the factories twice.
		/// </summary>
		private DriverManager()
		{

			// Default parameters initialization
			m_strLanguage = "en-GB";
			m_bComnunicationLock = false;

			// Proxies
			mProxiesList.Add(new Iec103ExtPlatformSerialConnectionProxyFactory());
			mProxiesList.Add(new Iec103ExtPlatformSFTPConnectionProxyFactory());

			mProtocolsList.Add((int)ProtocolTypeEnum.IEC870_5_103);

		}

		private void SetUILanguage()
		{
			if (m_strLanguage.Equals("de-DE", StringComparison.InvariantCultureIgnoreCase))
			{
			}
			else if (m_strLanguage.Equals("fr-FR", StringComparison.InvariantCultureIgnoreCase))
			{
			}
			else if (m_strLanguage.Equals("ru-RU", StringComparison.InvariantCultureIgnoreCase))
			{
			}
			else if (m_strLanguage.Equals("es-ES", StringComparison.InvariantCultureIgnoreCase))
			{
			}
		}


		/// <summary>
		/// This is a helper method. It must not be a part of DriverManager interface.
		/// </summary>
		/// <param name="path">Device folder.</param>
		/// <param name="device">Device element.</param>
		/// <returns>A point to settings file object or NULL.</returns>
		private object CreateSettingsFile(string path, DataDevice device)
		{
			return null;
		}

		/// <summary>
		/// This is a helper method. It must not be a part of DriverManager interface.
		/// </summary>
		/// <param name="path">Device folder.</param>
		/// <param name="device">Device element.</param>
		/// <returns>A point to settings file object or NULL.</returns>
		private object CreateBTCFile(string path, DataDevice device)
		{
			// no special settings file format for both Iec103
			return null;
		}

		/// <summary>
		/// This is a helper method. It must not be a part of DriverManager interface.
		/// </summary>
		/// <param name="path">Device folder.</param>
		/// <param name="device">Device element.</param>
		/// <returns>A point to settings file object or NULL.</returns>
		private object CreateReadout(string path, DataDevice device)
		{
			return null;
		}

		private string GetDMDir()
		{
			// Iec103 protocol doesn't have a separate Data Model.
            return string.Empty;
		}

		/// <summary>
		/// Builds an extension from the device type: 'p', a letter from the allowed set, any
		/// character, then a digit. For example "P K 3 5" becomes "pk35", which gives "*.k5v". A
		/// type that is null, shorter than four characters, or contains non-alphanumeric characters
		/// gives null.
		/// </summary>
		private string GetSpecyficSettingsExtension(string deviceType)
		{
			if (!string.IsNullOrEmpty(deviceType))
			{
				char compareLetter = '?';
				char compareDigit = '?';

				int iChar = 0;
				// Every space is removed, not only the leading and trailing ones, so "P K35" is
				// read the same as "PK35".
				deviceType = deviceType.Trim();
				//there may be more then one space - remove them all
				deviceType = deviceType.Replace(" ", "");
				// The type is lowered despite the variable's name. Uppercase types still match the
				// lowercase rules.
				char[] deviceTypeUpper = deviceType.ToLower().ToCharArray();
				foreach (char c in deviceTypeUpper)
				{
					if (!char.IsLetterOrDigit(c))
					{
						return null;
					}

					switch (iChar)
					{
						case 0:
							{
								if ('p' != c)
								{
									return null;
								}
								break;
							}
						case 1:
							{
								if (!Iec103ModelLettersOn2ndPosition.Contains(c.ToString()))
								{
									return null;
								}
								compareLetter = c;
								break;
							}
						case 2:
							{
								break;
							}
						case 3:
							{
								if (!char.IsDigit(c))
								{
									return null;
								}
								compareDigit = c;
								break;
							}
					}
					// Returns after the fourth character, so anything after it is never checked.
					if (++iChar >= 4)
					{
						return string.Format("*.{0}{1}v", compareLetter, compareDigit);
					}
				}
			}
			return null;

		}
		#endregion
	}
}
