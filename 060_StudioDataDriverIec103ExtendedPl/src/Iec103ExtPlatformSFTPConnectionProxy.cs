using System;
using System.ComponentModel;
using System.Diagnostics;
using Studio.Data.Library;
using Studio.Data.Library.Connection;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration.Connection;
using Studio.Logger;

namespace Studio.Data.Driver.Iec103.ExtendedPlatform
{
	/// <summary>
	/// This class implements the Iec103ExtPlatform SFTP connection.
	/// </summary>
	public class Iec103ExtPlatformSFTPConnectionProxy : SFTPExtPlatformConnectionProxy
	{
		#region Private data

		private int m_iResponse; /**< Holds response throws events */
		/// proxy extended common tasks to Avalanche
		private ExtPlatformConnectionProxyCommonTasks extPlatCommonTasks;

		Iec103DeviceProxy m_pParentDevice; /**< Pointer to the parent protocol instance */
		#endregion

		#region Private methods

		/// <summary>
		/// Sets connection parameters.
		/// </summary>
		/// <param name="strName"></param>
		/// <param name="strValue"></param>
		/// <returns></returns>
		protected int SetParam(string strName, string strValue)
		{
			// Starts as success so a name other than "BayAddress" is accepted without doing
			// anything, and the method then returns success.
			int iRetCode = Iec103ExtPlatform.Iec103Success;

			Debug.WriteLine("Iec103ExtPlatformSFTPConnectionProxy: SetParam: '" + strName + "' = " + strValue);
			// ---------------- BayAddress ----------------
			if (strName.CompareTo("BayAddress") == 0)
			{
				// The bus number is sent to the platform as the device address; a failing code is
				// returned to the caller as it is.
				iRetCode = Iec103ExtPlatform.SetEthernetDeviceAddress(strValue);
				if (iRetCode != Iec103ExtPlatform.Iec103Success)
				{
					Debug.WriteLineIf(iRetCode != 0, "Iec103ExtPlatformSFTPConnectionProxy::SetParam(): error occurred setting parameter" +
						" '" + strName + "' " + "(" + strValue + ")" + ".");
					return iRetCode;
				}
			}
			// Only reached on success, so iRetCode is 0 here and this line writes nothing.
			Debug.WriteLineIf(iRetCode != 0, "Iec103ExtPlatformSFTPConnectionProxy::SetParam(): error occurred setting parameter" +
					" '" + strName + "' " + "(" + strValue + ")" + ".");

			return iRetCode;
		}


		/// <summary>
		/// Sets connection type.
		/// </summary>
		/// <returns></returns>
		protected int SetConnectionType()
		{
			// The protocol name passed to the platform is fixed to "SFTP" for this proxy.
			return Iec103ExtPlatform.SetProtocol("SFTP");
		}
		#endregion

		#region Public properties

		/// <summary>
		/// Response property.
		/// allows to verify response throws events.
		/// </summary>
		[Browsable(false)]
		public int Response
		{
			get { return m_iResponse; } set { m_iResponse = value; }
		}

		#endregion

		/// <summary>
		/// Constructs a new Iec103 SFTP external platform connection proxy.
		/// </summary>
		/// <param name="element">Associated data element.</param>
		public Iec103ExtPlatformSFTPConnectionProxy(DataSFTPExtPlatformConnection element)
			: base(element)
		{
			// The association helper and the common tasks both take this proxy, so they must be
			// created after the base constructor has run.
			this.AssociationHelper = 
				new Iec103ExtPlatformAssociationHelper(this);
			extPlatCommonTasks = new Iec103ExtPlatformConnectionProxyCommonTasks(this);
		}

		/// <see cref="ExtPlatformConnectionProxyCommonTasks"/>
		public override bool IsExtPlatformConnection
		{
			get { return true; }
		}

		/// <see cref="ExtPlatformConnectionProxyCommonTasks"/>
		public override ExtPlatformConnectionProxyCommonTasks ExtPlatformConnProxyCommonTasks
		{
			get { return extPlatCommonTasks; }
		}


		/// <summary>
		/// <see cref="ProtocolType"/>
		/// </summary>
		public override int ProtocolType
		{
			// Must stay equal to the ",3" that the factory appends to SupportedType and to
			// Iec103ProtocolId in DriverManager.
			get { return 3; }
		}

		/// <summary>
		/// Sets connection parameters.
		/// </summary>
		public override int Setup()
		{
			// The connection data is cast to DataEthernetConnection; any other element type makes
			// this cast throw InvalidCastException.
			DataEthernetConnection element = (DataEthernetConnection)this.TypedData;
			int iBusAddress = (int)element.Bus;

			// Setup returns -1 when the address step fails and -2 when the protocol step fails, so
			// a caller can tell which step went wrong. The address is set before the connection
			// type.
			if (SetParam("BayAddress", iBusAddress.ToString()) != Iec103ExtPlatform.Iec103Success)
			{
				return -1;
			}

			if (SetConnectionType() != Iec103ExtPlatform.Iec103Success)
			{
				return -2;
			}

			return Iec103ExtPlatform.Iec103Success;
		}

		/// <summary>
		/// Tests connection.
		/// </summary>
		/// <returns></returns>
		public override bool Test()
		{
			// The result is set to Failed before anything else, so every early return or exception
			// leaves it as Failed. It is never set to a success value here.
			mTestConnectionResult = TestConnectionResultEnum.Failed;

			if (Canceled)
			{
				return false;
			}

			int iRet = Iec103ExtPlatform.Iec103Success;
			try
			{
				// The port is checked before the connection. A negative code stops the test, so
				// the connection check is not run.
				iRet = Iec103ExtPlatform.CheckCommPort();

				if (iRet < 0)
				{
					Debug.WriteLine(string.Format("Iec103ExtPlatformSFTPConnectionProxy::Test(): CheckCommPort() failed, return code: {0}.", iRet));
					// iRet is negative at this point, so this expression always gives false.
					return iRet >= Iec103ExtPlatform.Iec103Success;
				}

				iRet = Iec103ExtPlatform.Iec103CheckConnection();

				if (iRet < 0)
				{
					Debug.WriteLine(string.Format("Iec103ExtPlatformSFTPConnectionProxy::Test(): Iec103CheckConnection() failed, return code: {0}.", iRet));
					return iRet >= Iec103ExtPlatform.Iec103Success;
				}
			}
			catch (Exception e)
			{
				EventLogger.Instance.WriteException("Test connection failed. Exception occurred:\n", e);
				Debug.WriteLine("Iec103ExtPlatformSFTPConnectionProxy::Test(): Iec103CheckConnection() failed. Exception occurred.");
				Debug.WriteLine(e.Message);
				return false;
			}
			// Test succeeded, Avalanche will restarted
			extPlatCommonTasks.AskForRestart = true;
			return true;
		}

		/// <summary>
		/// Opens connection.
		/// </summary>
		/// <returns></returns>
		public override bool Open()
		{
			if (Canceled)
			{
				return false;
			}

			if (IsConnectionOpened)
			{
				return true;
			}

			// Address and protocol are sent to the platform again on every Open that is not
			// already open.
			if (Setup() != Iec103ExtPlatform.Iec103Success)
			{
				return false;
			}

			// The return value of SFTPConnect is ignored. Success is judged only from the state
			// read back afterwards, and the flag is set only if that state is Established.
			Iec103ExtPlatform.SFTPConnect();
			if (Iec103ExtPlatform.SFTPGetConnectionState() == (int)ExtendedPlatformConnectionState.Established)
			{
				mIsConnectionOpened = true;
			}

			return IsConnectionOpened;
		}

		/// <summary>
		/// Disconnects then connects.
		/// Drivers should implement this method only if the disconnect then connect mechanism is different
		/// than a simple close Then open.
		/// </summary>
		/// <returns></returns>
		public override bool Reopen()
		{
			Close();
			return Open();
		}

		/// <summary>
		/// Closes connection.
		/// </summary>
		/// <returns></returns>
		public override bool Close()
		{
			if (IsConnectionOpened)
			{
				// The platform is disconnected only when it still reports Established. If the
				// link has dropped by other means, only the flag is cleared.
				if (Iec103ExtPlatform.SFTPGetConnectionState() == (int)ExtendedPlatformConnectionState.Established)
				{
					Iec103ExtPlatform.SFTPDisconnect();
				}
				mIsConnectionOpened = false;
			}

			return true;
		}
	}
}
