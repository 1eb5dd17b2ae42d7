/*
 * Connects a background operation to a progress view, turning the operation's progress, message,
 * choice and completion events into view updates. The constructor subscribes to the worker's
 * events and Dispose unsubscribes them, so disposal releases the worker. Start runs the worker
 * only when it is idle and marks the view busy. Completion then fills the bar and clears the busy
 * flag. The status properties read through to the worker and fall back to defaults when no worker
 * is attached.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using Studio.View.Library;
using Studio.Data.Facade;

namespace Studio.View.Controls.Dialog
{
	public class ProgressDialogPresenter : GenericPresenter<IProgessDialogView>
	{
		#region Attributes
		private IBackgroundOperation mWorker;
		/// <summary>
		/// Set by Cancel and reset by Start, so IsSucceeded reports false after a cancel made
		/// through this presenter even if the worker reports success.
		/// </summary>
		private bool isPresenterCanceled = false;
		#endregion

		#region Constructor / Dispose
		public ProgressDialogPresenter(IProgessDialogView view, IBackgroundOperation worker)
			: base(view)
		{
			ChangeWorker(worker);
		}

		protected override void Dispose(bool dispose)
		{
			if (dispose)
			{
				ChangeWorker(null);
			}
			base.Dispose(dispose);
		}
		#endregion

		#region Events / Event handler
		/// <summary>
		/// Unhooks all four handlers from the previous worker before hooking the new one, so a
		/// replaced or released worker no longer updates this view; passing null only unhooks.
		/// </summary>
		private void ChangeWorker(IBackgroundOperation worker)
		{
			if (mWorker != null)
			{
				mWorker.OnProgressChanged -= new ProgressChangedEventHandler(OnWorkerProgressChanged);
				mWorker.OnWorked -= new RunWorkerCompletedEventHandler(OnRunWorkerCompleted);
				mWorker.MessageChanged -= new EventHandler<BackgroundMessageEventArgs>(OnWorkerMessageChanged);
				mWorker.WaitingForUserChoice -= new EventHandler<BackgroundChoiceEventArgs>(OnWorkerWaitingForUserChoice);
			}

			mWorker = worker;

			if (mWorker != null)
			{
				mWorker.OnProgressChanged += new ProgressChangedEventHandler(OnWorkerProgressChanged);
				mWorker.OnWorked += new RunWorkerCompletedEventHandler(OnRunWorkerCompleted);
				mWorker.MessageChanged += new EventHandler<BackgroundMessageEventArgs>(OnWorkerMessageChanged);
				mWorker.WaitingForUserChoice += new EventHandler<BackgroundChoiceEventArgs>(OnWorkerWaitingForUserChoice);
			}
		}

		/// <summary>
		/// Is invoked when Worker (Background Thread) complete
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		protected virtual void OnRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
			// Forces a full bar whatever percentage was last reported.
			ViewInstance.Value = 100;
			ViewInstance.Works = false;
        }

		private void OnWorkerProgressChanged(object sender, ProgressChangedEventArgs e)
		{
			ViewInstance.Value = e.ProgressPercentage;
		}

		private void OnWorkerMessageChanged(object sender, BackgroundMessageEventArgs e)
		{
			string message = e.Content;
			// Appends a localized hint to the message when the event asks to point the user to the
			// details.
			if (e.ReferDetails)
			{
				message += " " + Melrovex.Globalization.LanguageResources.GetString("UseShowDetails") + ".";
			}
			if (!e.IsStatusMessage) // Not a status message : refer a error message
			{
				ViewInstance.Label = message;
			}
			else
			{
				ViewInstance.SetLabelWithoutLog(message);
			}
		}

		/// <summary>
        /// Is invoked when worker thread waits for user response to a messagebox
		/// </summary>
		private void OnWorkerWaitingForUserChoice(object sender, BackgroundChoiceEventArgs e)
		{
			ViewInstance.AllowChoice(e.Content);
		}
		#endregion

		#region Interfaces
		public void Start()
		{
			// Ignored when there is no worker or it is already running, so repeated calls don't
			// restart it; the cancel flag is cleared for each new run.
			if (mWorker != null && !mWorker.IsBusy)
			{
				isPresenterCanceled = false;
				ViewInstance.Works = true;
				mWorker.RunWorkerAsync();
			}
		}

		/// <summary>
		/// Cancel the running progress dialog worker operation
		/// </summary>
		public void Cancel()
		{
			if (mWorker != null && mWorker.IsBusy)
			{
				mWorker.Cancel();
				// Recorded only when a running worker was asked to cancel; calls on an idle worker
				// change nothing.
				isPresenterCanceled = true;
			}
		}
		#endregion

		#region Properties
		public bool IsWorking
		{
			get
			{
				return mWorker != null && mWorker.IsBusy;
			}
		}

		public bool IsCancellationPending
		{
			get
			{
				return mWorker != null &&
								mWorker.CancellationPending;
			}
		}
		public bool IsCanceled
		{
			get
			{
				return mWorker != null &&
								mWorker.Canceled;
			}
		}

		public bool IsSucceeded
		{
			get
			{
				return mWorker != null &&
								mWorker.Succeeded && !isPresenterCanceled;
			}
		}
		public bool HasErrors
		{
			get
			{
				return mWorker != null &&
						mWorker.HasErrors;
			}
		}

		public MessageBoxIcon StatusIcon
		{
			get
			{
				if(mWorker != null)
				{
					 return mWorker.StatusIcon;
				}
				// Without a worker the icon defaults to Error.
				return MessageBoxIcon.Error;
			}
		}

		public DialogResult Choice
		{
			get
			{
				if (mWorker != null)
				{
					return mWorker.ChoiceResult;
				}
				return DialogResult.None;
			}
			// Writes are dropped when no worker is attached.
			set
			{
				if (mWorker != null)
				{
					mWorker.ChoiceResult = value;
				}
			}
		}

		public bool SkipChoice
		{
			get
			{
				return mWorker != null &&
					mWorker.SkipChoice;
			}
			set
			{
				if (mWorker != null)
				{
					mWorker.SkipChoice = value;
				}
			}
		}
		#endregion
	}
}
