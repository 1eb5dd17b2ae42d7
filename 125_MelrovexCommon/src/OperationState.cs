namespace Melrovex.Common
{
    /// <summary>
    /// State of a long operation run by the data-model service, as the service reports it.
    /// </summary>
    public enum OperationState
    {
        NotRunningYet,
        Running,
        Interrupted,
        Canceled,
        CompleteWithoutChanges,
        FinishedWithSuccess,
        FinishedWithWarning,
        FinishedWithError,
        FinishedWithRequiredCancel,
        // Studio's systems module (119) reads an operation that ended well under this name.
        Complete = FinishedWithSuccess
    }
}
