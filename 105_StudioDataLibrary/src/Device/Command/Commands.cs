using System;
using D = Studio.Data.Library;

namespace Studio.Data.Library.Device.Command
{
	/// <summary>
	/// Flags, so values combine with bitwise OR; each member is a distinct power of two, and
	/// Nothing (0) means no operation is supported.
	/// </summary>
	[Flags]
	public enum OnlineOperations
	{
		Nothing = 0, Groups = 1, Commands = 2, DateAndTimeSetting = 4, Password = 8, PasswordControlLevel = 16,
		DeviceAddress = 32, Breakers = 64, Properties = 128, SclCommands = 256, DisablingPorts = 512,
		ControlInputs = 1024,
		// Names the Modbus driver uses
		ONLINE_TIME_SYNC = DateAndTimeSetting,
		BREAKER_CONTROL = Breakers,
		READ_EVENT_RECORDS = 2048,
		ONLINE_CONFIGURE = 4096,
		WAVEFORM = 8192,
		LED_CONTROL = 16384,
		REMOTE_CONTROL = 32768,
		NORMAL = 65536,
		// Link kinds and operations of the IEC 103 cyber security devices
		Serial = 131072, Ethernet = 262144, SwitchBank = 524288, DeviceAccessRightsControl = 1048576
	}

	/// <summary>
	/// Result of a breaker open or close request.
	/// </summary>
	public enum BreakerOperateState
	{
		Success = 0, Timeout = 1, Failed = 2
	}

	/// <summary>
	/// Unknown (0) is the default value, so an uninitialized field reads as Unknown.
	/// </summary>
	public enum BreakerState
	{
		Unknown = 0, Opened = 1, Closed = 2
	}

	/// <summary>
	/// A breaker entry may drive a real breaker or a Modbus command.
	/// </summary>
	public enum BreakerType
	{
		Breaker = 0, ModbusCommand = 1
	}

	/// <summary>
	/// OK is 0, so callers can test success against zero; every other value is a distinct outcome.
	/// </summary>
	public enum ChangePasswordEnum
    {
		OK = 0,
        OKNoCompilance = 1,
        NoVerify = 2,
        NotValid = 3,
        Error = 4,
        NotSupported = 5,
        InvalidUsername = 6,
        NoSettings = 7,
        NotPermitted = 8,
        InsufficientAccess = 9,
        // Refusals of a new password that the drivers read back from the device
        DefaultPasswordNotAllowed = 10,
        PasswordTooShort = 11,
        DlmsAddressIsSameAsDefault = 12,
        // Names the Modbus driver uses
        noError = OK,
        unknownErrorDuringChange = Error,
        notSupportedByRelay = NotSupported,
        eUnsupprotedOperation = NotSupported,
        // Ends of a password change the IEC 103 driver reads back from the bridge
        UserCancel = 13,
        TunnelClosedByDevice = 14
    }

	/// <summary>
	/// Visible is 0 and is therefore the default status.
	/// </summary>
	public enum BreakersStatus
	{
		Visible = 0,
		NotVisible = 1,
		NotSupported = 2,
		// Read back from the device by the drivers
		Ok = 3,
		EnergizedSourceSide = 4,
		EnergizedLoadSide = 5
	}

	public interface ICommand
	{
		string Name { get; }

		/// <summary>
		/// Runs the command with the given id; the result tells whether it succeeded.
		/// </summary>
		bool Execute(int commandId);
	}

	public interface IBreakerList
	{
		/// <summary>
		/// Returns an int status code for the open request on the given breaker.
		/// </summary>
		int OpenBreaker(int breakerID);

		int CloseBreaker(int breakerID);

		string GetBreakerText(int breakerID);
	}
}
