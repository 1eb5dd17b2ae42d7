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
      Succeeded = 3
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
