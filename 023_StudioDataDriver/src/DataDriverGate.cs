namespace Studio.Data.Driver
{
	using System;
    using System.Collections.ObjectModel;
    using System.Diagnostics.CodeAnalysis;
	using Studio.Data.Library;
    using Studio.Data.Library.Device.Connection;
    using Studio.Data.Library.Device.Command;
    using Studio.Data.Model;
    using Studio.Data.Model.Configuration;
    using Studio.Data.Driver.File;

	/// <summary>
	/// Interface for communication with the drivers by the Studio applications
	/// </summary>
	public interface IDriverManager
    {
        #region Methods

        /// <summary>
        /// Public method to create and retrieve a collection with relay types for the specified Feature
        /// </summary>
        /// <param name="feature">An integer with the desired Feature identification</param>
        /// <returns>The collection with the Relay Type objects</returns>
        ARelayTypeCollection GetRelayTypes(int feature);


        #endregion Methods

        #region Properties

        /// <summary>
        /// Exposes the element proxy factories as a read-only collection, so callers cannot add or
        /// remove factories through this property.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors", Justification = "")]
        ReadOnlyCollection<IElementProxyFactory> ProxyFactories { get; }

		/// <summary>
		/// Public Member to retrieve the array with the supported protocol types by the concrete driver instance
		/// </summary>
        int[] ProtocolTypes { get; }

        /// <summary>
        /// Feature Data Collection - to be most probably splitted into the application separate interface
        /// </summary>
        /// <param name="protocol"></param>
        /// <returns></returns>
        int[] GetSupportedFeatures(int protocol);

		/// <summary>
		/// Declared with both get and set. The suppression notes that callers are only expected to
		/// set it.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1044:PropertiesShouldNotBeWriteOnly", Justification="False positive - the get method is not needed, it is inside the driver")]
		bool CommunicationLock { get; set; }

		/// <summary>
		/// Public method to check if specified file is Type Supported
		/// </summary>
		/// <param name="folder">The folder instance to query</param>
		/// <param name="isTypeSupported">State indicating if to check if the protocol type is supported</param>
		/// <param name="isModelSupported">State indicating if to check if the model is supported</param>
		/// <returns>True if the file is supported and false otherwise</returns>
        bool IsFeatureSupported(DataFileFolder folder, bool isTypeSupported, bool isModelSupported);

		/// <summary>
		/// Public method to check if specified file is Type Supported
		/// </summary>
        /// <param name="file">The file instance to query</param>
		/// <param name="filePath">Path to the configuration file</param>
		/// <returns>True if the file is supported and false otherwise</returns>
        bool IsFileSupported(DataFile file, string filePath);

	    /// <summary>
        /// Property to determine if the DNP3 features are provided with the driver or not
        /// </summary>
        /// <returns>True if the features are supported and false otherwise</returns>
        bool IsDNP3Supported { get; }


        /// <summary>
		/// Public method to retrieve the protocol name from the supported identification value
		/// </summary>
		/// <returns>A string with the protocol name</returns>
		string GetProtocolName();


		/// <summary>
		/// Public method to retrieve the protocol name from the supported identification value for the protocol and that is FW version specific
		/// </summary>
		/// <returns>A string with the protocol name</returns>
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId="0", Justification="False positive, the Studio.Data.Model is signed assembly"), 
		SuppressMessage("Microsoft.Performance", "CA1820:Test for empty strings using string length", Justification="Empty test would not produce the same results")]
		string GetProtocolName(int protocol);

        /// <summary>
        /// Public method to retrieve the DataModel Filename and conversion, if any
        /// </summary>
        /// <param name="device">The device whose data model name is retrieved</param>
        /// <returns>The DataModel Filename with or without feature name appended</returns>
        string GetDataModelFullName(DataDevice device);

        /// <summary>
        /// Public method to retrieve the DataModel Filename and conversion, if any
        /// </summary>
        /// <param name="device">The device whose data model name and supplier info are retrieved</param>
        /// <returns>The DataModel Filename with or without feature name appended</returns>
        string GetDataModelSupplierName(DataDevice device);

        /// <summary>
        /// Public method to retrieve the DataModel Filename and conversion, if any
        /// </summary>
        /// <param name="device">The device whose data model name is retrieved</param>
        /// <returns>The DataModel Filename without scan pattern or feature name appended</returns>
        string GetDataModelFullNameWithoutScan(DataDevice device);

        /// <summary>
        /// Public method to set the language of the Bridge tool
        /// </summary>
        string UILanguage { set; }

        /// <summary>
        /// Public method to set the date format in Event Log types
        /// </summary>
        string DateFormatInEventLogs { set; }

        /// <summary>
        /// Public method to set the directory containing persistent data
        /// </summary>
        string StorageDirectory { set; }

        /// <summary>
        /// Public method to get a directory containing data models schemas
        /// </summary>
        string DataModelDirectory { get; }

        /// <summary>
        /// Public property to indicate, that the Bridge is initialized property to prevent application from reusing the Bridge and to be able to relaunch the Studio applications under any circumstances
        /// </summary>
        bool IsBridgeInitialized { get; }

        /// <summary>
        /// Public property that indicates, that this driver is Generic, and thus supports 61850, Modbus, DNP3 protocols, etc..
        /// </summary>
        bool GeneralDriver { get; }

        #endregion Properties


        #region Methods

        /// <summary>
        /// Public method to initialize the remote driver manager
        /// </summary>
        /// <param name="windowHandle">The presenter window hanle</param>
        [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "object", Justification = "Maintaining the Integer")]
        void Initialize(ValueType windowHandle);

        /// <summary>
        /// Public method to reinitialize the remote driver manager
        /// </summary>
        void ReInitialize();

        /// <summary>
        /// Public method to shutdown the remote driver manager when the application is about to exit
        /// </summary>
        void Shutdown();

        /// <summary>
        /// Public method to analyze the small subset of device features
        /// </summary>
        /// <param name="device">The device whose features are analyzed</param>
        void AnalyzeDeviceFeatures(DataDevice device);

        /// <summary>
        /// Public method to prepare, analyze and create folders prior to passing them to the data model
        /// </summary>
        /// <param name="port">The port whose folders will or will not be analyzed</param>
        /// <returns>A collection of data file folder instances that supported by the driver</returns>
        ReadOnlyCollection<DataFileFolder> PrepareDevicePortFolders(DataDevicePort port);

        /// <summary>
        /// Public method to update, analyze and create folders after the data model has been read
        /// </summary>
        /// <param name="port">The port whose folders will or will not be analyzed</param>
        /// <returns>A collection of data file folder instances that supported by the driver</returns>
        ReadOnlyCollection<DataFileFolder> UpdateDevicePortFolders(DataDevicePort port);

        /// <summary>
        /// Public method to get the Command Control
        /// </summary>
        /// <returns>The command control instance</returns>
        AbstractCommandControl GetCommandControl(IConnectionProxy conn);


        /// <summary>
        /// Public method to create a new Config file from an empty template at the specified path,
        /// the template is chosen by the feature type
        /// </summary>
        /// <param name="path">The complete path string for the file creation</param>
        /// <param name="device">The device that will be related to the file</param>
        /// <param name="type">Enum that determines the type of file template to be chosen</param>
        /// 
        /// <returns>The template file</returns>
        object CreateFile(string path, DataDevice device, FileFolderEnum type, string icdTemplatePath);

        /// <summary>
        /// Public method to create a new Config file from an empty template at the specified path, the template is chosen by the feature type
        /// </summary>
        /// <param name="path">The complete path string for the file creation</param>
        /// <param name="device">The device that will be related to the file</param>
        /// <param name="type">Enum that determines the type of file template to be chosen</param>
        /// <returns>The template file</returns>
        object CreateFile(string path, DataDevice device, FileFolderEnum type);

        /// <summary>
        /// Public method to get full path of temporary ICD file prepared for the 61850 driver
        /// </summary>
        /// <param name="path">The complete path string for the file creation</param>
        /// <param name="device">The device that will be related to the file</param>
        /// <param name="type">Enum that determines the type of file template to be chosen</param>
        /// <returns>Full path of temporary ICD file prepared for the 61850 driver or null for other driver</returns>
        string[] GetIcdFiles(string path, DataDevice device, FileFolderEnum type);

        /// <summary>
        /// Public method to retrieve a file wrapper instance
        /// </summary>
        /// <param name="path">The path from which the file is retrieved</param>
        /// <param name="device">The device for which the file is retrieved</param>
        /// <param name="type">The type of file to be retrieved (see enum)</param>
        /// <param name="fileExits">Indicates if the file exists on persistent storage</param>
        /// <returns>An AbstractFile instance as a File Wrapper instance down the inheritance that will have all the attributes of the device External File</returns>
        object GetFileWrapper(string path, DataDevice device, FileFolderEnum type, bool fileExits);

        /// <summary>
        /// Public method to get the instance of the Error List Wrapper
        /// </summary>
        /// <param name="eSource">Enum that determines the type of source that will be parsed for errors</param>
        /// <returns>Returns a proper interface to the list wrapper instance with the specified buffer</returns>
        AErrorListWrapper GetErrorListWrapper(AErrorListWrapper.ErrorListSource eSource);

        /// <summary>
        /// Public method to setup connection with the connection params
        /// </summary>
        /// <param name="connParameters">Connection params from file</param>
        /// <returns>True - success, False - fail</returns>
        bool SetupConnection(IConnectionParameters connParameters, IntPtr connTunnelHandle);

        /// <summary>
        /// Public method to get the Specific file extensions
        /// </summary>
        /// <param name="device">The device that will be related to the file</param>
        /// <param name="type">Enum that determines the type of file template to be chosen</param>
        /// <returns>The array of the extensions</returns>
        string[] GetSpecificExtensions(DataDevice device, FileFolderEnum type);

        /// <summary>
        /// Public method to return the expected datamodel file name for the specified device
        /// </summary>
        /// <param name="devicename">Name of the device that will be checked for datamodel</param>
        /// <returns>Name of the datamodel that is expected for the specified device</returns>
        string GetExpectedDataModelFilename(string devicename);
        #endregion Methods
    }

    /// <summary>
    /// This represents the driver that will be implemented by all the concrete drivers.
    /// </summary>
    public interface IDriverModule
    {
        #region Properties

        /// <summary>
        /// Identifies the concrete driver module.
        /// </summary>
        DriverId Uid { get; }

        #endregion Properties


        #region Methods

        /// <summary>
        /// Public method to retrieve an interface to the Manager
        /// </summary>
        /// <returns>IDriverManager to the Driver Manager</returns>
        IDriverManager GetManager();

        #endregion Methods
    }
}
