using System;
using System.Collections.ObjectModel;
using Melrovex.Common;
using Studio.Data.Driver.File;
using Studio.Data.Facade.Context;
using Studio.Data.Library;
using Studio.Data.Library.Container;
using Studio.Data.Library.Device;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Facade
{
	/// <summary>
	/// Interface defining the facade.
	/// </summary>
	public interface IDataFacade
	{
		/// <summary>
		/// Occurs when a new element gets selected.
		/// </summary>
		event EventHandler<EventArgs<IElementProxy>> SelectionChanged;
		/// <summary>
		/// Raised when a proxy's displayed contents must be reloaded. Unlike SelectionChanged, the
		/// selection does not change.
		/// </summary>
		event EventHandler<EventArgs<IElementProxy>> ElementNeedsRefresh;

		/// <summary>
		/// Occurs when the facade is about to initialize.
		/// </summary>
		event EventHandler		Initializing;
		/// <summary>
		/// Occurs when the facade has completed its initialization.
		/// </summary>
		event EventHandler		Initialized;

        /// <summary>
        /// Initializes the driver.
        /// </summary>
        void Initialize(IntPtr mainWindowHandle, string path);

        /// <summary>
        /// Releases all resources.
        /// </summary>
        void Release();

		/// <summary>
		/// Gets wether the facade is initialized or not.
		/// </summary>
		bool		IsInitialized { get; }

		/// <summary>
		/// Gets or sets the configuration toplevel container containing all subelements.
		/// </summary>
		IContainerFacade		MainContainer { get; set; }

		/// <summary>
		/// Gets the element selection history.
		/// </summary>
		SelectionHistory		SelectionHistory { get; }

		/// <summary>
		/// Forces selection broadcasting.
		/// </summary>
		void                    BroadcastSelection();

		/// <summary>
		/// Gets or sets the currently selected element.
		/// </summary>
		IElementProxy               SelectedElement { get; set; }
		/// <summary>
		/// Context elements related to the current selection.
		/// </summary>
		ContextElements				ContextElements { get; }
        
		/// <summary>
		/// Creates a new proxy.
		/// </summary>
		/// <param name="element">Element Model for which the proxy is created.</param>
		/// <returns>Proxy.</returns>
		IElementProxy				CreateProxy(IElement element);
		/// <summary>
		/// Deletes an existing proxy.
		/// </summary>
		/// <param name="element">Element Model that has the proxy.</param>
		void						DeleteProxy(IElement element);
        /// <summary>
        /// Delete an existing proxy recursively, first child then parent
        /// </summary>
        /// <param name="element">Elemenet Model that has the proxy.</param>
        void                        DeleteProxyRecurent(IElement element);
		/// <summary>
		/// Gets the installed drivers.
		/// </summary>
		DriverCollection			Drivers { get; }
		/// <summary>
		/// Gets the element proxies.
		/// </summary>
		ElementProxyCollection		Proxies { get; }
		/// <summary>
		/// The set of factories used when CreateProxy builds a proxy for an element.
		/// </summary>
		ElementProxyFactorySet      ProxyFactories { get; }
		/// <summary>
		/// Retrieve the supported relay types for the current devices.
		/// </summary>
		/// <param name="feature">Constant identifying the feature.</param>
		/// <returns>List of supported device types.</returns>
		ReadOnlyCollection<ARelayType>	GetSupoortedDeviceTypes(int feature);
		/// <summary>
		/// Check if is support at least one device type configured to be connected using provided protocol.
		/// </summary>
		/// <param name="protocol">Specified protocol.</param>
		/// <returns>Wheter the device is supported or not</returns>
		bool IsAnyDeviceUsingGivenProtocolSupported(ProtocolTypeEnum protocol);
		/// <summary>
		/// Analyze the device functionalities.
		/// </summary>
		/// <param name="device">Reference to the DataDevice object.</param>
		void	AnalyzeDeviceFeatures(DataDevice device);
		/// <summary>
		/// Analyze the functionalities of a device.
		/// </summary>
		/// <param name="device">Reference to the DataDevice object.</param>
		/// <param name="port">Reference to the DataDevicePort object.</param>
		void	AnalyzeDeviceFeatures(DataDevice device, DataDevicePort port);

		/// <summary>
		/// Verifies that the device is supported.
		/// </summary>
		/// <param name="proxy">Device Address.</param>
		void	ValidateDeviceSupport(IDeviceProxy proxy);

		/// <summary>
		/// Determines if the specified protocol is supported.
		/// </summary>
		/// <param name="protocol">Protocol to check.</param>
		/// <returns>True if the protocol is supported; otherwise false.</returns>
		bool	IsDriverSupported(ProtocolTypeEnum protocol);

		/// <summary>
		/// Checks if a device type is supported.
		/// </summary>
		/// <param name="collection">Reference to the data file collection.</param>
		/// <param name="type">Device type.</param>
		/// <returns>True if supported; otherwise false</returns>
		bool	IsSupportedType(ReadOnlyCollection<ARelayType> collection, string type);
		/// <summary>
		/// Checks if a device type is supported.
		/// </summary>
		/// <param name="collection">Reference to the data file collection.</param>
		/// <param name="type">Device type.</param>
		/// <returns>True if supported; otherwise false</returns>
		bool	IsSupportedType(ARelayTypeCollection collection, string type);
		/// <summary>
		/// Check if a device model is supported.
		/// </summary>
		/// <param name="collection">Reference to the models collection.</param>
		/// <param name="model">Device model to be searched in the settings files.</param>
		/// <param name="extChar">ADMT extension to be searched.</param>
		/// <returns>True it the model is supported; otherwise false.</returns>
		bool	IsSupportedModel(ARelayModelCollection collection, string model, char extChar);

        /// <summary>
		/// Retrieves the devices with the specified parent.
		/// </summary>
		/// <param name="parent">The parent to be used as a filter.</param>
		/// <returns>Array of DataDevices if found; otherwise null</returns>
		DataDevice[] GetDevices(IElement parent);
		/// <summary>
		/// Retrieves the devices for a parent element.
        ///	Solves the case of elements that are being imported
		/// when imported few types (hand refilter/ edit/ export)
		/// </summary>
		/// <param name="parent">Element.</param>
		/// <returns>List of devices or empty array list.</returns>
		DataDevice[] GetDevicesForElement(IElement parent);

		/// <summary>
		/// Gets a specified device type.
		/// </summary>
		/// <param name="collection">Reference to a device type collection.</param>
		/// <param name="type">Searched device type.</param>
		/// <returns>Reference to the device type if found; otherwise null.</returns>
		ARelayType		GetType(ReadOnlyCollection<ARelayType> collection, string type);

		/// <summary>
		/// Gets the models from the given collection depending on the specified device type.
		/// </summary>
		/// <param name="collection">The device types collection to be searched.</param>
		/// <param name="type">The device type.</param>
		/// <returns>The models collection.</returns>
		ARelayModelCollection	GetModels(ReadOnlyCollection<ARelayType> collection, string type);
		/// <summary>
		/// Gets the models from IEC103 collection depending on the specified device type.
		/// </summary>
		/// <param name="collection">Reference to a collection.</param>
		/// <param name="type">Device type identifier.</param>
		/// <returns>Reference to found models.</returns>
		ARelayModelCollection	GetIEC103Models(ReadOnlyCollection<ARelayType> collection, string type);

        /// <summary>
        /// Gets the models from the given collection depending on the specified device type.
        /// </summary>
        /// <param name="collection">The device types collection to be searched.</param>
        /// <param name="type">The device type.</param>
        /// <returns>The models collection.</returns>
         ARelayModelCollection GetModels(ARelayTypeCollection collection, string type);
        /// <summary>
        /// Gets the languages from a collection.
        /// </summary>
        /// <param name="collection">The models collection to search the languages.</param>
        /// <param name="model">The device model to be searched.</param>
        /// <param name="extChar">The ADMT extension character to be searched.</param>
        /// <returns>List of languages if found model; otherwise null.</returns>
        ALangDescCollection GetLanguages(ARelayModelCollection collection, string model, char extChar);

        /// <summary>
        /// Gets the languages associated with the model
        /// </summary>
        /// <param name="model">the relay model</param>
        /// <returns></returns>
        ALangDescCollection GetLanguages(ARelayModel model);

        /// <summary>
        /// Gets the Languages collection of a model from a collections of relay types
        /// </summary>
        /// <param name="collection">The collection to search the languages.</param>
        /// <param name="deviceType">The device type.</param>
        /// <param name="deviceModelId">The device model Id.</param>
        /// <returns></returns>
        ALangDescCollection GetLanguages(ReadOnlyCollection<ARelayType> collection, string deviceType, string deviceModelId);

        #region GetAvailableLanguages...

        /// <summary>
        ///   Gets the available languages from a connection, folder type and device Ids</summary>
        /// <param name="protocol">int (in)- the protocol Id.</param>
        /// <param name="folderType">int (in)- the folder type Id</param>
        /// <param name="deviceType">int (in)- the device type Id</param>
        /// <param name="deviceModel">int (in)- the device model Id</param>
        /// <param name="extraChar">char (in)- the ADMT extension character.</param>
        /// <returns>ReadOnlyCollection<string></returns>
        ReadOnlyCollection<string> GetAvailableLanguages(int protocol, int folderType, string deviceType, string deviceModel, char extraChar);

        /// <summary>
        /// Gets the available languages from a connection, folder type and device Ids
        /// </summary>
        /// <param name="protocol">int (in)- the protocol Id.</param>
        /// <param name="folderType">int (in)- the folder type Id</param>
        /// <param name="deviceType">int (in)- the device type Id</param>
        /// <param name="deviceModel">int (in)- the device model Id</param>
        /// <returns>ReadOnlyCollection<string></returns>
        ReadOnlyCollection<string> GetAvailableLanguages(int protocol, int folderType, string deviceType, string deviceModel);

        #endregion GetAvailableLanguages...

		/// <summary>
		/// Retrieves the sub files of a specified element.
		/// </summary>
		/// <param name="element">Model element.</param>
		/// <returns>List of subfiles if exists; otherwise null.</returns>
		IFileProxy[]	GetSubFiles(IElement element);

        /// <summary>
        ///   Gets the Element's path from the root, using the '/' character as a
        ///   separator.</summary>
        /// <param name="proxy">IElementProxy to analyze.</param>
        /// <returns>Entire path</returns>
        string GetElementPath(IElementProxy proxy);

        /// <summary>
        ///   Validates that the model corresponding to the proxy is compatible. If not, then
        ///   print a warning.</summary>
        /// <param name="proxy">IElementProxy to validate the version for.</param>
        void ValidateElementProxy(IElementProxy proxy);

        /// <summary>
        ///   Refreshes the contents of an element.</summary>
        /// <param name="proxy">IElementProxy to be refreshed.</param>
        void RefreshElement(IElementProxy proxy);
	}
}
