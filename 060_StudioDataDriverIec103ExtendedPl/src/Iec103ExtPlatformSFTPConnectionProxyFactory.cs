using Studio.Data.Library;
using Studio.Data.Library.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration.Connection;

namespace Studio.Data.Driver.Iec103.ExtendedPlatform
{
	/// <summary>
	/// This class allows creation of Iec103 external platform SFTP connection proxies.
	/// </summary>
	public class Iec103ExtPlatformSFTPConnectionProxyFactory : SFTPExtPlatformConnectionProxyFactory
	{
		/// <summary>
		/// Creates a new Iec103 SFTP external platform connection.
		/// </summary>
		/// <param name="element">Associated data element.</param>
		/// <returns>A new connection for the associated device.</returns>
		public override IElementProxy Create(IElement element)
		{
			// Any element that is not a DataSFTPExtPlatformConnection, including null, gives a
			// null proxy instead of an exception.
			DataSFTPExtPlatformConnection extConn = element as DataSFTPExtPlatformConnection;

			if (extConn != null)
			{
				return new Iec103ExtPlatformSFTPConnectionProxy(extConn);
			}

			return null;
		}

		/// <summary>
		/// Indicates which protocol is supported by this connection proxy factory.
		/// </summary>
		public override string SupportedType
		{
			// Appends protocol id 3 to the base list, for example "X" becomes "X,3". It must match
			// ProtocolType in the proxy.
			get { return string.Format("{0},3", base.SupportedType); }
		}
	}
}
