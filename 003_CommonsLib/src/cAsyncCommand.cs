namespace CommonsLib
{
  /// <summary>
  /// Base of the commands that run asynchronously: ExecuteAsync starts the work, and the command
  /// reports its end through CommandFinished, which sets Result and raises OnCommandFinished.
  /// </summary>
  public abstract class cAsyncCommand
  {
    public delegate void CommandFinishedHandler(bool result);
    public delegate void CommandStatusChangedHandler(string status);

    /// <summary>Raised once the command has finished, with its result.</summary>
    public event CommandFinishedHandler OnCommandFinished;

    /// <summary>Raised when the command reports a new status text.</summary>
    public event CommandStatusChangedHandler OnCommandStatusChanged;

    /// <summary>Set by a command whose work was aborted.</summary>
    protected bool m_IsAborted;

    /// <summary>The last error text of the command.</summary>
    protected string m_Err = string.Empty;

    /// <summary>The result given to CommandFinished; false until the command has finished.</summary>
    public bool Result { get; private set; }

    /// <summary>True when the command's work was aborted.</summary>
    public bool IsAborted => m_IsAborted;

    /// <summary>The last error text of the command.</summary>
    public string Error => m_Err;

    /// <summary>Starts the command; it ends by calling CommandFinished.</summary>
    public abstract void ExecuteAsync();

    protected void CommandFinished(bool result)
    {
      Result = result;
      OnCommandFinished?.Invoke(result);
    }

    protected void CommandStatusChanged(string status)
    {
      OnCommandStatusChanged?.Invoke(status);
    }
  }
}
