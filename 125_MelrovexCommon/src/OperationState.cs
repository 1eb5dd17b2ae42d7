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
        Complete,
        CompleteWithoutChanges,
        FinishedWithSuccess,
        FinishedWithWarning,
        FinishedWithError,
        FinishedWithRequiredCancel
    }
}
