/*
 * Base workers that talk to an ExtPlatform device through a connection proxy.
 * AbstractExtPlatformWorker binds the proxy and sends its communication errors to the worker's
 * error list. It also checks the protocol's communication lock and relays the platform's raw
 * messages. AbstractExtPlatformExtractWorker adds the list of remote and local path pairs that a
 * subclass works through.
 */
using System.Collections.Generic;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Driver.Iec103;
using Studio.Data.Driver.Iec103.ExtendedPlatform;
using Studio.Data.Driver;

namespace Studio.Data.Facade.Workers.ExtendedPlatform
{
	public abstract class AbstractExtPlatformWorker : AbstractConnectionRelatedWorker
    {
		public AbstractExtPlatformWorker(IConnectionProxy conn, IDataFacade facade)
			: base(facade)
		{
			this.ConnectionProxy = conn;
			this.InitErrorListWrapper(conn, AErrorListWrapper.ErrorListSource.Communication);
		}
		/// <summary>
		/// Returns true only when all of these hold: a facade exists, the connection proxy
		/// implements IProtocolType, and that protocol's driver manager is found and reports
		/// CommunicationLock. If any of them is missing, the result is false.
		/// </summary>
		protected bool CheckCommunicationLock()
		{
			IProtocolType proto = this.ConnectionProxy as IProtocolType;
			if ((this.DataFacade != null) && (proto != null))
			{
				IDriverManager driver = this.DataFacade.Drivers.GetManager(proto.ProtocolType);
				if ((driver != null) && (driver.CommunicationLock))
				{
					return true;
				}
			}
			return false;
		}
		/// <summary>
		/// Passes each raw message from Iec103ExtPlatform to ChangeMessage in list order; the
		/// second argument to the driver is fixed to true.
		/// </summary>
		protected void LogExtPlatformMessages(bool includeIdZeroMsgs)
		{
			foreach (string msg in Iec103ExtPlatform.GetMessagesListRaw(includeIdZeroMsgs, true))
			{
				ChangeMessage(msg);
			}
		}
    }

	public abstract class AbstractExtPlatformExtractWorker : AbstractExtPlatformWorker
	{
		//Ext Platform
		public struct RemoteLocalPath
		{
			public string remotePath;
			public string localPath;
		}
		protected List<RemoteLocalPath> mFilesToExtract;

		public AbstractExtPlatformExtractWorker(IConnectionProxy conn, IDataFacade facade, List<RemoteLocalPath> filesToExtract)
			: base(conn, facade)
		{
			mFilesToExtract = filesToExtract;
		}
	}
}
