using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.InteropServices;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.Iec103
{
	/// <summary>
	///Iec103 serial connection proxy.
	/// </summary>
	public partial class Iec103SerialConnectionProxy : SerialConnectionProxy
	{
		/// <summary>
		/// The response.
		/// </summary>
		int m_iResponse;

		/// <summary>
		/// Sets the connection type.
		/// </summary>
		/// <returns>failure code</returns>
		protected virtual int SetConnectionType ()
		{
			Debug.WriteLine (" Iec103SerialConnectionProxy: Setup connection type to Serial");
			return AIec103FileDll.Iec103SetSerialComm ();
		}

		/// <summary>
		/// Gets or sets the response.
		/// </summary>
		/// <value>The response.</value>
		[Browsable(false)]
		public int Response 
		{
			get { return m_iResponse; }
			set { m_iResponse = value; }
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="T:Studio.Data.Driver.Iec103.Iec103SerialConnectionProxy"/> class.
		/// </summary>
		public Iec103SerialConnectionProxy (DataSerialConnection element) : base (element)
		{
			if (String.IsNullOrEmpty (base.TypedData.Password))
			{
				/// Iec103SerialConnectionProxy supports connection without password.
				/// In this case, a non-empty placeholder password is set.
				base.TypedData.Password = "AAAA";
			}

			AssociationHelper = new Iec103AssociationHelper(this);
		}

		/// <summary>
		/// Gets ProtocolType
		/// </summary>
		public override int ProtocolType
		{
			get
			{
				return 3;
			}
		}

		/// <summary>
		/// Applies connection setting.
		/// </summary>
		/// <returns>failure code</returns>
		public override int Setup ()
		{
			/// Call parent method to set other general parameters.
			/// Note that each sub-class has additional parameters (depending on protocol).
			
			int baudRate = base.TypedData.BaudRate;
			if (SetParam ("BaudRate", baudRate.ToString()) != 0)
				return -1;
			
			// COM port
			if (SetParam ("COMPort", base.TypedData.Port) != 0)
				return -2;
			
			int dataBits = base.TypedData.DataLen;
			if (SetParam ("DataLength", dataBits.ToString()) != 0)
				return -3;
			
			// Parity
			int parity = base.TypedData.Parity;
			if (SetParam ("Parity", parity.ToString()) != 0)
				return -4;
			
			int relayAddress = base.TypedData.Address;
			if (SetParam ("RelayAddress", relayAddress.ToString()) != 0)
				return -6;
			
			int responseTime = base.TypedData.Response;
			if (SetParam ("ResponseTime", responseTime.ToString()) != 0)
				return -12;
			
			bool activateRTS = base.TypedData.ActivateRTS;
			if (SetParam ("ActivateRTS", activateRTS.ToString()) != 0)
				return -15;
			
			bool activateDTR = base.TypedData.ActivateDTR;
			if (SetParam ("ActivateDTR", activateDTR.ToString()) != 0)
				return -16;

			if (0 == SetConnectionType())
				return 0;
			else
				return -20;
		}

		/// <summary>
		/// Sets up the connection.
		/// </summary>
		public override bool Open()
		{
			int returnValue = -1;

			// Validate.
			if (Canceled)
				return false;
			
			// Check open state.
			if (IsConnectionOpened)
				return true;

			// Test
			if (!base.Test())
			{
				// Once canceled, serial connection will be permanently disabled.
				return false;
			}
			
			// Setup.
			if (Setup() != 0)
			{
				// Once canceled, serial connection will be permanently disabled.
				return false;
			}

			try
			{
				if (Canceled)
					return false;

				returnValue = AIec103FileDll.Iec103OpenConnection ();
			}
			catch (Exception ex) // Handle all managed exceptions.
			{
				Debug.WriteLine (nameof(Iec103SerialConnectionProxy) + "::"
					+ nameof(AIec103FileDll.Iec103OpenConnection) + "() failed. Exception occured.");
				Debug.WriteLine (ex.Message);
				return false;
			}
		
			if (returnValue != 0)
			{
				Debug.WriteLine (nameof(Iec103SerialConnectionProxy) + "::"
					+ nameof(AIec103FileDll.Iec103OpenConnection) + "() failed, error: " + returnValue);
				return false;
			}
			
			Debug.WriteLine (nameof(Iec103SerialConnectionProxy) + "::"
				+ nameof(AIec103FileDll.Iec103OpenConnection) + "().");
			mIsConnectionOpened = true;
			mIsConnectionEstablished = true;
			return true;
		}
		
		/// <summary>
		/// Reopens the connection. 
		/// -> always Open, because Iec103 reopen is not supported
		/// </summary>
		public override bool Reopen()
		{
			/// Note that IEC 103 connection is not reopenable.
			return Open ();
		}

		/// <summary>
		/// Closes the connection.
		/// </summary>
		public override bool Close()
		{
			Debug.WriteLine (nameof(Iec103SerialConnectionProxy) + "::"
				+ nameof(Close) + "() use Terminate() to close Iec103 serial connection");

			/// Connection is not closed until connection is terminated.
			return true;
		}

		/// <summary>
		/// Terminates connection.
		/// </summary>
		public override bool Terminate()
		{
			if (this.Equals (RestrictedConnections.Instance.GetActiveSerialConnection()))
			{
				Debug.WriteLine(nameof(Iec103SerialConnectionProxy) + "::"
				+ nameof(Terminate) + "(), connection is removed from active connection list");
				RestrictedConnections.Instance.RemoveActiveSerialConnection (this);
			}
			else
			{
				Debug.WriteLine(nameof(Iec103SerialConnectionProxy) + "::"
				+ nameof(Terminate) + "(), connection is not the active one");
			}
				
			mIsConnectionEstablished = false;
			return CloseConnection();
		}
		
		/// <summary>
		/// Gets whether connection opened.
		/// </summary>
		public override bool IsConnectionOpened
		{
			get{
				//If connection is not established --> set IsConnectionOpened to false
				if (!mIsConnectionEstablished)
				{
					mIsConnectionOpened = false;
				}
				return mIsConnectionOpened;
			}
		}

		/// <summary>
		/// The m is connection established.
		/// </summary>
		private bool mIsConnectionEstablished = false;

		/// <summary>
		/// The m parent device.
		/// </summary>
		private Iec103DeviceProxy m_pParentDevice;
	}
}
