using System;
using Lorvenia.SettingConverter.Interface.Errors;

namespace Lorvenia.SettingConverter.Interface.Progress
{
    /// <summary>
    /// Stage events nest inside the main OperationStarted and OperationCompleted events, and the
    /// errors gathered during the run are kept in the collection this interface inherits.
    /// </summary>
    public interface IOperationProgress : IErrorCollection
    {
        /// <summary>
        /// Event fired after the main operation has started.
        /// </summary>
        event EventHandler<OperationStartedEventArgs> OperationStarted;

        /// <summary>
        /// Event fired after a sub operation has started.
        /// </summary>
        event EventHandler<OperationStartedEventArgs> OperationStageStarted;

        /// <summary>
        /// Event fired after the current operation's progress has changed.
        /// </summary>
        event EventHandler<OperationProgressChangedEventArgs> OperationProgressChanged;

        /// <summary>
        /// Event fired after a sub operation has completed.
        /// </summary>
        event EventHandler<OperationCompletedEventArgs> OperationStageCompleted;

        /// <summary>
        /// Event fired after the main operation has completed.
        /// </summary>
        event EventHandler<OperationCompletedEventArgs> OperationCompleted;
    }
}
