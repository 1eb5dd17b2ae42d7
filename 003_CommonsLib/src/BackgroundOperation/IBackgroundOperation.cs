#region Using Directives

using System;
using System.ComponentModel;
using System.Windows.Forms;

#endregion

namespace CommonsLib.BackgroundOperation
{

  /// <summary>
  /// Defines the interface to implement in order to be used with the <see cref="IProgessDialogView"/> interface.
  /// </summary>
  public interface IBackgroundOperation
  {

    #region Properties



    /// <summary>
    /// Gets the status icon.
    /// </summary>
    MessageBoxIcon StatusIcon { get; }

    /// <summary>
    /// Gets a value indicating whether the process has encountered one or more error or warning.
    /// </summary>
    bool HasErrors { get; }

    /// <summary>
    /// Gets a value indicating whether the process has been successfully ended.
    /// </summary>
    bool Succeeded { get; }

    /// <summary>
    /// Gets a value indicating whether the process has been canceled.
    /// </summary>
    bool Canceled { get; }

    /// <summary>
    /// Gets a value indicating whether the process is running.
    /// </summary>
    bool IsBusy { get; }

    /// <summary>
    /// Gets a value indicating whether the process has been ended.
    /// </summary>
    bool IsCompleted { get; }

    /// <summary>
    /// Gets a value indicating whether the process is trying to cancel.
    /// </summary>
    bool CancellationPending { get; }

    /// <summary>
    /// Gets the message to log.
    /// </summary>
    string Message { get; }

    /// <summary>
    /// Gets or sets the result of a choice received from the main UI thread.
    /// </summary>
    DialogResult ChoiceResult { get; set; }

    /// <summary>
    /// Gets or sets a value indicating whether to skip the choice
    /// for all the next choices.
    /// <remarks>
    /// Currently this feature is implemented for the 
    /// <see cref="BackgroundChoiceButtons.RenameSkipCancel"/> choice type.
    /// </remarks>
    /// </summary>
    bool SkipChoice { get; set; }

    #endregion

    #region Events

    /// <summary>
    /// Occurs when the worker process starts.
    /// </summary>
    event DoWorkEventHandler OnWorking;

    /// <summary>
    /// Occurs when the worker process is completed.
    /// </summary>
    event RunWorkerCompletedEventHandler OnWorked;

    /// <summary>
    /// Occurs when the worker process progress has been changed.
    /// </summary>
    event ProgressChangedEventHandler OnProgressChanged;

    /// <summary>
    /// Occurs when the message has been changed by the worker process.
    /// </summary>
    event EventHandler<BackgroundMessageEventArgs> MessageChanged;

    /// <summary>
    /// Occurs when the worker process is waiting for a user choice.
    /// </summary>
    event EventHandler<BackgroundChoiceEventArgs> WaitingForUserChoice;

    /// <summary>
    /// Occurs when the worker process has been canceled.
    /// </summary>
    event EventHandler OperationCanceled;

    #endregion

    #region Methods

    /// <summary>
    /// Cancels this worker process.
    /// </summary>
    void Cancel();

    /// <summary>
    /// Starts the process.
    /// </summary>
    void RunWorkerAsync();

    /// <summary>
    /// Reports the worker process progress.
    /// </summary>
    /// <param name="percentProgress">The progress value.</param>
    void ReportProgress( int percentProgress );

    #endregion

  }

}
