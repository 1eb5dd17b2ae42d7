namespace Melrovex.Common
{
    /// <summary>
    /// The failure an error message of the data-model service reports; named after the exception that caused it.
    /// </summary>
    public enum ServiceMessageErrorType
    {
        None,
        CrcCheckException,
        DeserializationException,
        FolderInitialisationFailed,
        InvalidPathException,
        NoEnoughSpaceException,
        OperationCanceledException,
        OperationRefusedException,
        OverWriteRefusedException,
        ServiceIsBusyWithOtherOperation,
        UnauthorizedAccessException,
        UserCannotLogInException,
        ValidationFailed,
        WindowsServiceCannotBeStarted
    }
}
