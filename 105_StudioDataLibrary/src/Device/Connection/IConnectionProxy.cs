/*
 * Declares the result codes and contracts for opening, testing, cancelling and closing a device
 * connection. TestConnectionResultEnum is a 64-bit flag set and OpenConnectionResultEnum a 32-bit
 * one, and in both many members are aliases that share the value of an earlier member, so a bit
 * test cannot tell aliases apart. IConnectionProxy reports both results together with an
 * IAssociationHelper that reads serial, type and model data. ISerialConnection adds the settings
 * of a serial line.
 */
using System;
using A = Studio.Data.Library.Connection;
using B = Studio.Data.Library.File;
using C = Studio.Data.Model.Configuration;

namespace Studio.Data.Library.Device.Connection
{
	/// <summary>
	/// Flags over a long base, so up to 64 independent bits can be combined with bitwise OR, for
	/// example PortOpened | OnlineInfo gives 0x0003.
	/// </summary>
	[Flags]
	public enum TestConnectionResultEnum : long
	{
		/// <summary>
		/// Failure is zero and sets no bit, so Enum.HasFlag(Failure) is true for every value; test
		/// for it by equality instead.
		/// </summary>
		Failure = 0,
		PortOpened = 0x0001,
		OnlineInfo = 0x0002,
		ParentPresent = 0x0004,
		SerialSet = 0x0010,
		SerialMatch = 0x0020,
		InitialValue = 0x0040,
		InvalidPassword = 0x0080,
		InvalidEquipment = 0x0100,
		NoDataModel = 0x0200,
		RelayNotConnected = 0x0400,
		OnlyOneDeviceInstanceAllowed = 0x0800,
		MinorSoftwareVersionMatch = 0x1000,
		BridgeError = 0x2000,
		ModelRestrictedCharsMatch = 0x4000,
		ModelOptionalCharsMatch = 0x8000,
		RelayFullyCompliant = 0x10000,
		RelayPartiallyCompliant = 0x20000,
		RelayNonCompliant = 0x40000,
		CannotConnectModemConnectionOpened = 0x80000,
		ModemNotDefined = 0x100000,
		// Names the other parts use: the results above under their names, then further result bits
		None = Failure,
		Fail = Failure,
		Failed = Failure,
		NoResult = Failure,
		BitResult_None = Failure,
		eUnknown = Failure,
		CommUnknown = Failure,
		CommSerialOk = PortOpened,
		BitResult_CommLibraryOk = PortOpened,
		ConnectedOnline = OnlineInfo,
		CommOk = OnlineInfo,
		ConnectionOk = OnlineInfo,
		ConnectionSuccessful = OnlineInfo,
		TestConnectionResultConnectionEstablished = OnlineInfo,
		TEST_RESULT_SUCCESS = OnlineInfo,
		AllOk = OnlineInfo,
		NoError = OnlineInfo,
		DataRead = OnlineInfo,
		BitResult_DeviceFound = OnlineInfo,
		NameplateModelInfoRead = OnlineInfo,
		WrongPassword = InvalidPassword,
		ModemIsNotDefined = ModemNotDefined,
		ModemIsNotSelected = ModemNotDefined,
		NotConnected = RelayNotConnected,
		TestConnectionResultNoRelayFound = RelayNotConnected,
		DataModelNotInstalled = NoDataModel,
		VersionMatch = MinorSoftwareVersionMatch,
		Match = SerialMatch,
		ModelMatch = ModelRestrictedCharsMatch,
		ModelAccepted = ModelRestrictedCharsMatch,
		eDevTest_NoAPI = BridgeError,
		TestConnectionResultCommunicationsFailure = BridgeError,
		/// <summary>
		/// AssociationOk takes the next bit after ModemNotDefined, and its own aliases and those of
		/// CouldNotOpenPort and CommunicationPortLocked reuse these new bits.
		/// </summary>
		AssociationOk = 0x200000,
		AlreadyAssociated = AssociationOk,
		IsAssociated = AssociationOk,
		TheConnectedDeviceAlreadyAccociates = AssociationOk,
		CouldNotOpenPort = 0x400000,
		CannotOpenConnection = CouldNotOpenPort,
		ErrorOpeningPort = CouldNotOpenPort,
		CommunicationPortLocked = 0x800000,
		IDE_PortIsBusy = CommunicationPortLocked,
		TestConnectionResultResourceInUse = CommunicationPortLocked,
		ACTIVE_SESSION_REMAINS = 0x1000000,
		AckMessages = 0x2000000,
		AssociationPhysicalDeviceVersionOk = 0x4000000,
		AssociationWarn = 0x8000000,
		CuttingEdgeFeatureEnabled = 0x10000000,
		CyclicRecorderAvailable = 0x20000000,
		DeviceIsAlpha1 = 0x40000000,
		/// <summary>
		/// From bit 31 upward the literals carry an L suffix and need the long base type; the
		/// highest bit used is 0x800000000000000, bit 59.
		/// </summary>
		DeviceIsRejected = 0x80000000L,
		EmptySerialInProject = 0x100000000L,
		EmptySerialOnlineAfterCommission = 0x200000000L,
		EmptySerialOnlineBeforeCommission = 0x400000000L,
		ExecutionFail = 0x800000000L,
		IDE_AskChoiceToFindDiffConnectionDevice = 0x1000000000L,
		IDE_CanReadDataFromDevice = 0x2000000000L,
		IDE_ConnectionContainsDevice = 0x4000000000L,
		IDE_ProduceNameExisted = 0x8000000000L,
		IDE_SearchConnectionDeviceModelNoExisted = 0x10000000000L,
		IDE_SearchConnectionDeviceModelNoPartiallyDifferent = 0x20000000000L,
		IDE_SearchConnectionSerialNumberDifferent = 0x40000000000L,
		IDE_SearchConnectionSerialNumberExisted = 0x80000000000L,
		IDE_SearchConnectionSoftwareReferenceExisted = 0x100000000000L,
		IDE_TerminateSelectedConnection = 0x200000000000L,
		IecCorruptedFrame = 0x400000000000L,
		IecMultipleRequests = 0x800000000000L,
		IsRelated = 0x1000000000000L,
		Last100Stored = 0x2000000000000L,
		NoDeviceAssociated = 0x4000000000000L,
		OrganizedDataMismatch = 0x8000000000000L,
		Reconnection = 0x10000000000000L,
		RelayTypeAccepted = 0x20000000000000L,
		RestrictedBaseConnection = 0x40000000000000L,
		RestrictedPermanentConnection = 0x80000000000000L,
		SecondDevice = 0x100000000000000L,
		SwitchGearSerialIsNotEmpty = 0x200000000000000L,
		TransferPossible = 0x400000000000000L,
		TransferPossibleWithStudioModeConnectionPoint = 0x800000000000000L
	}

	/// <summary>
	/// A plain int flag set in which Success is zero, so a clean open sets no bit.
	/// </summary>
	[Flags]
	public enum OpenConnectionResultEnum
	{
		Success = 0,
		PortIsOpen = 0x0001,
		ParametersAreWrong = 0x0004,
		PortNameIsWrong = 0x0008,
		PortIsInInvalidState = 0x0010,
		UnauthorizedState = 0x0020,
		Error = 0x0040,
		InvalidPassword = 0x0080,
		DataModelMissed = 0x0100,
		ModemNotDefined = 0x0200,
		// The names the connection test maps onto its results: the port in use, a failed open, a link the connection policy refuses
		CommunicationPortLocked = PortIsOpen,
		CannotOpenConnection = Error,
		/// <summary>
		/// This is a new bit, 0x0400, while the member of the same name in TestConnectionResultEnum
		/// is 0x80000000000000. Shared names such as ModemNotDefined also differ in value (0x0200
		/// here, 0x100000 there), so a cast between the two enums does not keep the name.
		/// </summary>
		RestrictedPermanentConnection = 0x0400
	}

	public interface IAssociationHelper
	{
		/// <summary>
		/// Returns the same flag type as TestConnectionResult, so its bits can be combined with
		/// that property's value.
		/// </summary>
		TestConnectionResultEnum CheckAssociationStatus();

		void PostCheckAssociationStatusWork();

		bool Associate();

		bool IgnoreSerial();

		string Serial();

		string Type();

		string MinorSoftwareVersion();

		string Model();

		string PresentedModel();

		string SerialFieldName();
	}

	public interface IConnectionProxy : IElementProxy
    {
        /// <summary>
        /// Opens a connection.
        /// </summary>
        bool Open();

        /// <summary>
        /// Reopens a connection.
        /// </summary>
        bool Reopen();

        /// <summary>
        /// Closes an connection.
        /// </summary>
        bool Close();

        /// <summary>
        /// Tests a connection.
        /// </summary>
        bool Test();

        /// <summary>
        /// Prepares a connection before opening. Sometimes is necessary to override MZ default setBaudRate method.
        /// Default value is zero (0).
        /// </summary>
        int Setup();

        /// <summary>
        /// Cancels an open connection process
        /// </summary>
        void Cancel();

        void ResetCancel();

        /// <summary>
        /// Gets an connection tunnel pointer (HANDLE).
        /// </summary>
        IntPtr GetConnectionTunnelHandle();

		/// <summary>
		/// Gets whether an connection has ReadOnly attribute.
		/// </summary>
		bool IsReadOnly();

		bool Canceled { get; }

		/// <summary>
		/// Settable through the interface, unlike OpenConnectionResult, which is read-only here.
		/// </summary>
		TestConnectionResultEnum TestConnectionResult { get; set; }

		OpenConnectionResultEnum OpenConnectionResult { get; }

		bool IsFlagSet(TestConnectionResultEnum flag);

		IAssociationHelper AssociationHelper { get; }
        
        bool IsModemConnection { get; }
        
        bool IsExtPlatformConnection { get; }

		bool IsConnectionOpened { get; }

		A.ExtPlatformConnectionProxyCommonTasks ExtPlatformConnProxyCommonTasks { get; }
	}

	/// <summary>
	/// Adds serial line settings to the connection contract. Parity and StopBits are plain ints
	/// rather than an enum, and listing IElementProxy again changes nothing, since IConnectionProxy
	/// already inherits it.
	/// </summary>
	public interface ISerialConnection : IConnectionProxy, IElementProxy
    {
        string Port { get; set; }
        int Address { get; set; }
        int BaudRate { get; set; }
        int DataBits { get; set; }
        int Parity { get; set; }
        int StopBits { get; set; }
    }
}
