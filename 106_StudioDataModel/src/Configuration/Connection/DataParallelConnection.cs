/*
 * Holds a parallel connection's port number and timeout and routes visitors to their parallel
 * method. Clone copies these values together with the credentials and the default flag. The
 * parameter exchange methods leave both connParams and the object unchanged, and the constructors
 * set no port type.
 */
namespace Studio.Data.Model.Configuration.Connection
{
	public class DataParallelConnection : DataConnection
	{
    [Comparable("Port")]
    public int Port
    {
      get { return mPort; }
      set { mPort = value; }
    }

    [Comparable("Timeout")]
    public int Timeout
    {
      get { return mTimeout; }
      set { mTimeout = value; }
    }

		public DataParallelConnection(long id, string name, string description, IElement parent)
			: base(id, name, description, parent)
		{
		}

		public DataParallelConnection(IElement parent)
			: this(-1, string.Empty, string.Empty, parent)
		{
		}

		public override void Accept(IVisitor visitor)
		{
			if (visitor != null)
				visitor.VisitParallelConnection(this);
		}

		public override object Clone()
		{
			return new DataParallelConnection(DatabaseId, Name, Description, Parent)
			{
				Password = Password,
        Username = Username,
        IsDefault = IsDefault,
        Port = Port,
        Timeout = Timeout
			};
		}
		public override void CopyToConnectionParameters(IConnectionParameters connParams)
		{
		}

		public override void CopyFromConnectionParameters(IConnectionParameters connParams)
		{
		}

    private int mPort;
    private int mTimeout;
	}
}
