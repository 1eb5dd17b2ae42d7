namespace Studio.View.Module.Systems.Managers.Utils
{
    /// <summary>
    /// Specific result with some information about it.
    /// </summary>
    public enum OperationResult
    {
        /// <summary>
        /// Zero is the default, so an unassigned result reads as a failure.
        /// </summary>
        Failed = 0,
        Success = 1,
        SuccessWithoutChanges = 2,
        FailedByAccessPermission = 3,
        FailedByServiceIsBusy = 4,
        Unknown = 5,
    }
}
