#region Using Directives

using CommonsLib.BackgroundOperation;
using System.ComponentModel;
using System.Windows.Forms;
using CommonsLib.View;
using CommonsLib.Properties;

#endregion



namespace CommonsLib.Dialogs.Progress
{

  /// <summary>
  /// Presenter class to handler for <see cref="IProgessDialogView"/> dialog.
  /// </summary>
  public class ProgressDialogPresenter : GenericPresenter<IProgessDialogView>
  {

    #region Private Fields

    /// <summary>
    /// Background operation instance.
    /// </summary>
    private IBackgroundOperation mWorker;

    /// <summary>
    /// Indicates whether the presenter has been canceled.
    /// </summary>
    private bool isPresenterCanceled;

    #endregion

    #region Constructors

    /// <summary>
    /// Initializes a new instance of this class.
    /// </summary>
    /// <param name="view">The view instance.</param>
    /// <param name="worker">The background operation instance.</param>
    public ProgressDialogPresenter( IProgessDialogView view, IBackgroundOperation worker )
      : base( view )
    {
      // Subscribing here means a null worker is allowed. Start and Cancel then do nothing, and
      // every status property reports its fallback value.
      ChangeWorker( worker );
    }


    #endregion

    #region Protected Methods

    /// <summary>
    /// Releases all the allocated resources of this instance.
    /// </summary>
    /// <param name="dispose">
    /// A value indicating whether the managed resources should be disposed.
    /// </param>
    protected override void Dispose( bool dispose )
    {
      if ( dispose )
      {
        // Passing null detaches all four handlers, so the worker no longer holds this presenter or
        // updates a disposed view.
        ChangeWorker( null );
      }

      base.Dispose( dispose );
    }

    #endregion

    #region Private Methods

    /// <summary>
    /// Changes the worker instance.
    /// </summary>
    /// <param name="worker">The new background operation instance.</param>
    private void ChangeWorker( IBackgroundOperation worker )
    {
      // The old worker is detached first so it stops driving this view once it is replaced.
      if ( mWorker != null )
      {
        mWorker.OnProgressChanged -= OnWorkerProgressChanged;
        mWorker.OnWorked -= OnRunWorkerCompleted;
        mWorker.MessageChanged -= OnWorkerMessageChanged;
        mWorker.WaitingForUserChoice -= OnWorkerWaitingForUserChoice;
      }

      mWorker = worker;

      if ( mWorker != null )
      {
        mWorker.OnProgressChanged += OnWorkerProgressChanged;
        mWorker.OnWorked += OnRunWorkerCompleted;
        mWorker.MessageChanged += OnWorkerMessageChanged;
        mWorker.WaitingForUserChoice += OnWorkerWaitingForUserChoice;
      }
    }

    #endregion

    #region Events Handlers

    /// <summary>
    /// Listens to the <see cref="IBackgroundOperation.OnWorked"/> event raised by the background operation instance.
    /// </summary>
    /// <param name="sender">The sender.</param>
    /// <param name="e">The conveyed arguments.</param>
    protected virtual void OnRunWorkerCompleted( object sender, RunWorkerCompletedEventArgs e )
    {
      // Forces the bar to full whatever percentage was last reported.
      ViewInstance.Value = 100;
      ViewInstance.Works = false; //hide the waiting circle when the work is finished
    }

    /// <summary>
    /// Listens to the <see cref="IBackgroundOperation.OnProgressChanged"/> event raised by the background operation instance.
    /// </summary>
    /// <param name="sender">The sender.</param>
    /// <param name="e">The conveyed arguments.</param>
    private void OnWorkerProgressChanged( object sender, ProgressChangedEventArgs e )
    {
      // The percentage is passed through as is. Line 113 treats 100 as full, so workers are
      // expected to report on a 0 to 100 scale.
      ViewInstance.Value = e.ProgressPercentage;
    }

    /// <summary>
    /// Listens to the <see cref="IBackgroundOperation.MessageChanged"/> event raised by the background operation instance.
    /// </summary>
    /// <param name="sender">The sender.</param>
    /// <param name="e">The conveyed arguments.</param>
    private void OnWorkerMessageChanged( object sender, BackgroundMessageEventArgs e )
    {
      string message = e.Content;

      // Appends an extra sentence to the refer to details.
      if ( e.ReferDetails )
      {
        // Example: a content of "Failed" becomes "Failed", a space, the resource text and a final
        // period.
        message += string.Format( " {0}.", Resources.PleaseUseShowDetails );
      }

      // Non-status messages go through Label, the logged message. Status messages only replace the
      // label text and are not logged.
      if ( !e.IsStatusMessage )
      {
        ViewInstance.Label = message;
        return;
      }

      ViewInstance.SetLabelWithoutLog( message );
    }

    /// <summary>
    /// Listens to the <see cref="IBackgroundOperation.WaitingForUserChoice"/> event raised by the background operation instance.
    /// </summary>
    /// <param name="sender">The sender.</param>
    /// <param name="e">The conveyed arguments.</param>
    private void OnWorkerWaitingForUserChoice( object sender, BackgroundChoiceEventArgs e )
    {
      // The worker waits for an answer here, so the view must set Choice or the application may
      // block.
      ViewInstance.AllowChoice( e.Content );
    }

    #endregion

    #region Public Methods

    /// <summary>
    /// Launch the worker process.
    /// </summary>
    public void Start()
    {
      // The IsBusy check keeps a running worker from being started again. Works is set before
      // RunWorkerAsync so the waiting indicator shows before any worker event arrives.
      if ( ( mWorker != null ) && ( !mWorker.IsBusy ) )
      {
        isPresenterCanceled = false;
        ViewInstance.Works = true; //show Initial waiting circle
        mWorker.RunWorkerAsync();
      }
    }


    /// <summary>
    /// Cancels the worker process.
    /// </summary>
    public void Cancel()
    {
      if ( ( mWorker != null ) && ( mWorker.IsBusy ) )
      {
        // The flag is set only if the worker was running; the next Start resets it. IsSucceeded
        // stays false for this run even if the worker later reports Succeeded.
        mWorker.Cancel();
        isPresenterCanceled = true;
      }
    }

    #endregion

    #region Public Properties

    /// <summary>
    /// Gets a value indicating whether the worker is busy.
    /// </summary>
    public bool IsWorking
    {
      get
      {
        return ( mWorker != null ) && ( mWorker.IsBusy );
      }
    }

    /// <summary>
    /// Gets a value indicating whether the process is stopping.
    /// </summary>
    public bool IsCancellationPending
    {
      get
      {
        return ( mWorker != null ) && ( mWorker.CancellationPending );
      }
    }

    /// <summary>
    /// Gets a value indicating whether the process has been stopped.
    /// </summary>
    public bool IsCanceled
    {
      get
      {
        return ( mWorker != null ) && ( mWorker.Canceled );
      }
    }

    /// <summary>
    /// Gets a value indicating whether the process is terminated and 
    /// has been ended without errors and has not been canceled.
    /// </summary>
    public bool IsSucceeded
    {
      get
      {
        return ( mWorker != null ) && ( mWorker.Succeeded ) && !isPresenterCanceled;
      }
    }

    /// <summary>
    /// Gets a value indicating whether the process is terminated and 
    /// has been ended with at least on error.
    /// </summary>
    public bool HasErrors
    {
      get
      {
        return ( mWorker != null ) && ( mWorker.HasErrors );
      }
    }

    /// <summary>
    /// Gets the status icon.
    /// </summary>
    public MessageBoxIcon StatusIcon
    {
      get
      {
        if ( mWorker != null )
        {
          return mWorker.StatusIcon;
        }

        // With no worker, the status reads as Error.
        return MessageBoxIcon.Error;
      }
    }

    /// <summary>
    /// Gets or sets the result of the choice.
    /// </summary>
    /// <remarks>
    /// This property value must be set by application when receiving the <see cref="IBackgroundOperation.WaitingForUserChoice"/> 
    /// event, otherwise the application might lock indefinetly.
    /// </remarks>
    public DialogResult Choice
    {
      get
      {
        if ( mWorker != null )
        {
          return mWorker.ChoiceResult;
        }

        // With no worker there is no choice, and setting Choice is ignored.
        return DialogResult.None;
      }

      set
      {
        if ( mWorker != null )
        {
          mWorker.ChoiceResult = value;
        }
      }
    }

    /// <summary>
    /// Gets or sets a value indicating whether to skip the choice
    /// for all the next choices.
    /// </summary>
    public bool SkipChoice
    {
      get
      {
        return ( mWorker != null ) && ( mWorker.SkipChoice );
      }

      set
      {
        if ( mWorker != null )
        {
          mWorker.SkipChoice = value;
        }
      }
    }

    #endregion

  }

}
