using Studio.Data.Driver;
using Studio.Data.Library.Device.Connection;

namespace Studio.Data.Facade.Connection.Restricted
{
	/// <summary>
    /// Defines the base interface for a connection manipulator.
    /// Is used in order to achieve the goal of building only one type
    /// of connection per device when a communication (for test ) is 
    /// tried.
	/// </summary>
	public abstract class RestrictedConnectionUtils
	{
		/// <summary>
		/// Used for modification of the the restricted connections.
		/// </summary>
		private RestrictedConnections mRestrictedConnections;

        /// <summary>
        /// Implementations report whether the restricted connection they handle is present.
        /// </summary>
        public abstract bool Exists();

        /// <summary>
        /// Decides whether the given connection proxy counts as a session for the
        /// restricted-connection rules.
        /// </summary>
        public abstract bool IsSession(IConnectionProxy nConnProxyToBePerformed);

		protected RestrictedConnections RestrictedConnections
		{
			get { return mRestrictedConnections; }
		}

        /// <summary>
        /// The RestrictedConnections instance is kept for the object's whole lifetime and is
        /// exposed to subclasses only through the protected property.
        /// </summary>
        protected RestrictedConnectionUtils(RestrictedConnections nRestrictedConnections)
		{
			mRestrictedConnections = nRestrictedConnections;		
		}
	}
}
