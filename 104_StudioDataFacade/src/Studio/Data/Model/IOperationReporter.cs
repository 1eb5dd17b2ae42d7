namespace Studio.Data.Model
{
    /// <summary>Defines the features that an operation reporter must provide.</summary>
    public interface IOperationReporter
    {
        /// <summary>
        /// Reports progress as a percentage of the current operation.
        /// </summary>
        void ReportProgress(int percentage);

        /// <summary>Logs a specific message.</summary>
        void LogMessage(string message);

        /// <summary>
        /// Gets a value indicating whether the current operation was canceled.
        /// </summary>
        bool OperationCanceled { get; }
    }
}
