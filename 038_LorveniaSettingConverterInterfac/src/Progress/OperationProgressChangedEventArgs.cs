using System;

namespace Lorvenia.SettingConverter.Interface.Progress
{
    /// <summary>
    /// Event data carrying the current progress of an operation as an integer that cannot change
    /// after construction.
    /// </summary>
    public class OperationProgressChangedEventArgs : EventArgs
    {
        #region Properties

        /// <summary>
        /// Gets the progress.
        /// </summary>
        /// <value>The progress.</value>
        public int Progress { get; }

        #endregion Properties

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="OperationProgressChangedEventArgs" /> class
        /// with the specified progress updates.
        /// </summary>
        /// <param name="progress">Progress updates.</param>
        public OperationProgressChangedEventArgs(int progress)
        {
            // Stored without range checks, so any int, negative ones included, passes through
            // unchanged.
            Progress = progress;
        }

        #endregion Constructors
    }
}
