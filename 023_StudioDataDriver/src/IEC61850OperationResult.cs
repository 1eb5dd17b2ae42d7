namespace Studio.Data.Driver
{
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// Interface that describes Result of 61850 device operation.
    /// </summary>
    public enum IEC61850OperationResult : int
    {
        /// <summary>
        /// Operation successfully passed with no errors.
        /// </summary>
        Success = 0,

        /// <summary>
        /// Unspecified error has happened during this operation.
        /// </summary>
        OtherError = 1,

        /// <summary>
        /// Communications initialising failed.
        /// </summary>
        CommsInitialisationFailed = 2,

        /// <summary>
        /// Cannot create a binary file.
        /// </summary>
        CannotCreateBinaryFile = 3,

        /// <summary>
        /// Cannot create a CID file.
        /// </summary>
        CannotCreateCidFile = 4,

        /// <summary>
        /// Device is not ready.
        /// </summary>
        DeviceIsNotReady = 5,

        /// <summary>
        /// No response from device.
        /// </summary>
        NoResponseFromDevice = 6,

        /// <summary>
        /// Unable to switch banks.
        /// </summary>
        UnableToSwitchBanks = 7,

        /// <summary>
        /// Upload failure.
        /// </summary>
        UploadFailure = 8,

        /// <summary>
        /// Device is not compatible.
        /// </summary>
        DeviceNotCompatible = 9,

        /// <summary>
        /// Input parameter is invalid.
        /// </summary>
        InvalidParameter = 10,

        /// <summary>
        /// Connection error.
        /// </summary>
        ConnectionError = 11,

        /// <summary>
        /// Operation passed; the same value as Success.
        /// </summary>
        Ok = Success,

        /// <summary>
        /// Operation failed.
        /// </summary>
        Failure = 12,

        /// <summary>
        /// Operation was cancelled by the user.
        /// </summary>
        Canceled = 13,

        /// <summary>
        /// No template file is available for the device.
        /// </summary>
        FailureTemplateFileNotAvailable = 14,

        /// <summary>
        /// The template file is not valid.
        /// </summary>
        FailureTemplateFileNotValid = 15,

        /// <summary>
        /// The template file is wrong or unknown.
        /// </summary>
        FailureTemplateFileWrongOrUnknown = 16,

        /// <summary>
        /// The current version of the template file is not supported.
        /// </summary>
        FailureTemplateFileCurrentVersionNotSupported = 17,

        /// <summary>
        /// The template file is too old.
        /// </summary>
        FailureTemplateFileTooOld = 18,

        /// <summary>
        /// The device refused the operation to this user.
        /// </summary>
        NotAuthorized = 19,

        /// <summary>
        /// The device failed to carry out the operation.
        /// </summary>
        DeviceFailure = 20,

        // The names the IEC 61850 bank extraction reports under
        InitializeConnectionFailed = CommsInitialisationFailed,
        OpeningConnectionFailed = ConnectionError,
        DeviceNotReady = DeviceIsNotReady,
        DeviceNotIEC61850 = DeviceNotCompatible,
        DeviceNotResponding = NoResponseFromDevice,
        GeneralFailure = DeviceFailure,
        SwitchingBanksFailed = UnableToSwitchBanks,
        UploadFailed = UploadFailure,
        FailedCreatingCidFile = CannotCreateCidFile,
        FailedCreatingBinaryFile = CannotCreateBinaryFile,
        Failed = Failure,
    }
}
