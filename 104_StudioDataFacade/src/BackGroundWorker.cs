using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Studio.Data.Facade
{
	/// <summary>
	/// Defines the different possibilities of caption name of the button, shown on dialogs in background operations.
	/// </summary>
	public enum BackgroundChoiceButtons
	{
		/// <summary>
		/// The caption of the button is "Ingore"
		/// </summary>
		Ignore = 0,

		/// <summary>
		/// The caption of the button is "Cancel"
		/// </summary>
		Cancel = 1,

		/// <summary>
		/// The buttons will be "Yes" "No" and "Cancel"
		/// </summary>
		YesNoCancel = 2,

		/// <summary>
		/// The buttons will be "Yes" , "No" , "Ignore" and "Cancel"
		/// </summary>
		YesNoIgnoreCancel = 3,

		/// <summary>
		/// The buttons will be "Yes" and "No"
		/// </summary>
		YesNo = 4,

		/// <summary>
		/// The buttons will be "Yes to all" and "No to all"
		/// </summary>
		YesNoEx = 5,

		/// <summary>
		/// Will not display any buttons
		/// </summary>
		Nothing = 6,

		/// <summary>
		/// Will show Rename, Skip and Cancel buttons
		/// </summary>
		RenameSkipCancel = 7,

		// The names the progress dialog reads for the sets above (the buttons it shows for each),
		// then the further sets it offers
		CancelOk = YesNoCancel,
		CancelYesNo = YesNoIgnoreCancel,
		YesContinue = YesNo,
		YesContinueAll = YesNoEx,
		YesContinueIgnoreAll = Ignore,
		RenameSkip = RenameSkipCancel,
		YesIgnore = 8,
		YesAllNoCancel = 15,
	}

	/// <summary>
	/// Defines the result of the background operation after it has finished execution.
	/// </summary>
	public enum BackgroundOperationStatus
	{
		/// <summary>
		/// Success is 0, so it is the default value of an unassigned status field.
		/// </summary>
		Success = 0,
		SuccessWithWarning = 1,
		Error = 2,
		// Names the settings document's workers use for the same results
		Successfully = Success,
		SuccessfullyWithWarnings = SuccessWithWarning,
		Warning = SuccessWithWarning,
		Succeeded_with_warnings = SuccessWithWarning,
		Failed = Error,
	}

	/// <summary>
	/// Defines the necessary interface for a background operation.
	/// </summary>
	public interface IBackgroundOperation
    {
        #region Properties

        /// <summary>
        ///Gets Status the icon.
        /// </summary>
        MessageBoxIcon StatusIcon { get; }

        /// <summary>
        /// Gets a value indicating wether the operation has finished with errors or not.
        /// </summary>
        bool HasErrors { get; }

		/// <summary>
		/// Gets a value indicating wether the operation has finished successfully.
		/// </summary>
		bool Succeeded { get; }

		/// <summary>
		/// Gets a value indicating wether the operation has been canceled.
		/// </summary>
		bool Canceled { get; }

		/// <summary>
		/// Gets rhe value indicating wether the operation has been completed.
		/// </summary>
		bool IsBusy { get; }
		/// <summary>
		/// Reports that the operation has finished, whatever its outcome.
		/// </summary>
		bool IsCompleted { get; }
		/// <summary>
		/// Set once cancellation has been requested, which may be before the work actually stops.
		/// Long-running work should poll this flag.
		/// </summary>
		bool CancellationPending { get; }

		/// <summary>
		/// Gets the message received after operation has been performed.
		/// The message has to be empty if status is success.
		/// </summary>
		string Message { get; }

		/// <summary>
		/// Operation's user's choice.
		/// </summary>
		DialogResult ChoiceResult { get; set; }

		/// <summary>
		/// Determines if the message asking the user's choice is to be skipped.
		/// This will force the return of the ChoiceResult object without the asking
		/// the user about his choice.
		/// </summary>
		bool SkipChoice { get; set; }

		#endregion

		#region Events

		/// <summary>
		/// Called on asynchronous operations.
		/// </summary>
		event DoWorkEventHandler OnWorking;

		/// <summary>
		/// Called when an asynchronous operation has been completed.
		/// </summary>
		event RunWorkerCompletedEventHandler OnWorked;

		/// <summary>
		/// Called when the operation's progress has changed.
		/// </summary>
		event ProgressChangedEventHandler OnProgressChanged;

		/// <summary>
		/// Called when the message has changed.
		/// </summary>
		event EventHandler<BackgroundMessageEventArgs> MessageChanged;

		/// <summary>
		/// Called when the operation is waiting for an user's choice.
		/// </summary>
		event EventHandler<BackgroundChoiceEventArgs> WaitingForUserChoice;

		/// <summary>
		/// Called when the operation has been canceled.
		/// </summary>
		event EventHandler OperationCanceled;

		#endregion

		/// <summary>
		/// Cancel the operation.
		/// </summary>
		void Cancel();

		/// <summary>
		/// Starts an asynchronous background operation.
		/// </summary>
		void RunWorkerAsync();

		/// <summary>
		/// Sets the progress percentage on the progress bar.
		/// 0 - Will hide the progress bar.
		/// 1 - Will show an indeterminate progress bar.
		/// 2-100 - Will show a determinate progress bar and will set the percentage value on it.
		/// </summary>
		/// <param name="percentProgress">The progress percentage.</param>
		void ReportProgress(int percentProgress);
	}

	/// <summary>
	/// Defines the necessary interface for a background operation's view.
	/// </summary>
	public interface IBackgroundWorkerView
	{
		/// <summary>
		/// The overloads set either a single status message or several messages. The icon, where
		/// one is given, selects the message kind shown in the view.
		/// </summary>
		void ChangeMessage(string value, MessageBoxIcon icon);
		void ChangeMessages(string[] values, MessageBoxIcon icon);
        void ChangeMessages(string[] values);
        void ChangeMessage(string value);
        void ChangeMessage(string value, bool isStatusMessage);
		/// <summary>
		/// Blocks until the user answers. The buttons argument decides which DialogResult values
		/// can come back.
		/// </summary>
		DialogResult WaitForUserChoice(string message, BackgroundChoiceButtons buttons);
		event EventHandler<BackgroundChoiceEventArgs> WaitingForUserChoice;
	}
}
