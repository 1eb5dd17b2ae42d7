namespace Studio.Data.Facade.Connection.Restricted
{
  public abstract class OperDetails
  {
    /// <summary>
    /// Unknown is 0, so a default value means no result.
    /// </summary>
    public enum Status
    {
      Unknown = 0,
      Failed = 1,
      Aborted = 2,
      Succeeded = 3,
      // Ending the sessions before a new connection: at least one was ended, or there was none
      Completed = 4,
      Skipped = 5
    }

    public Status Result
    {
      get;
      protected set;
    }

    public OperDetails(Status nStatus)
    {
      Result = nStatus;
    }
  }
}
