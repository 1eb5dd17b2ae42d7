/*
 * Outcome of CanNewConnectionOpen: the status, plus the sessions ended to allow the connection, or
 * null when none were ended.
 */
namespace Studio.Data.Facade.Connection.Restricted
{
  public class NewConnectionOpenDetails : OperDetails
  {
    public CompletedConnections CompletedConnections
    {
      get;
      private set;
    }

    public NewConnectionOpenDetails(Status nStatus, CompletedConnections nCompletedConnections)
      : base(nStatus)
    {
      CompletedConnections = nCompletedConnections;
    }
  }
}
