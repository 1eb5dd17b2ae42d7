using System;
using System.Diagnostics;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.Iec103
{
	/// <summary>
	/// Iec103 S30 serial connection proxy.
	/// </summary>
	public class Iec103S30SerialConnectionProxy : Iec103SerialConnectionProxy
	{
		/// <summary>
		/// Sets the parameter.
		/// </summary>
		/// <returns>failure code</returns>
		/// <param name="strName">Name.</param>
		/// <param name="strValue">String value.</param>
		protected override int SetParam(string strName, string strValue)
		{
			if (0 == strName.CompareTo("Password"))
			{
				Debug.WriteLine (nameof(Iec103S30SerialConnectionProxy) + ": SetParam: '" + strName + "' = " + "********");
			}
			else
			{
				Debug.WriteLine (nameof(Iec103S30SerialConnectionProxy) + ": SetParam: '" + strName + "' = " + strValue);
			}

			int returnValue = 0;

			if (0 == strName.CompareTo("Username"))
			{
				// When an empty string is passed, an error is generated.
				unsafe
				{
					sbyte* suserNameBuffer = (strValue != null) ? Module1.ToAnsiString(strValue) : null;
					returnValue = AIec103FileDll.Iec103SetS30Username(suserNameBuffer);
					Module1.FreeAnsiString(suserNameBuffer);
				}
			}
			else if (0 == strName.CompareTo("Password"))
			{
				// When an empty string is passed, an error is generated.
				unsafe
				{
					sbyte* spasswordBuffer = (strValue != null) ? Module1.ToAnsiString(strValue) : null;
					returnValue = AIec103FileDll.Iec103SetS30Password(spasswordBuffer);
					Module1.FreeAnsiString(spasswordBuffer);
				}
			}
			else
			{
				returnValue = base.SetParam(strName, strValue);
			}
			return returnValue;
		}
		
		/// <summary>
		/// Sets the connection type.
		/// </summary>
		/// <returns>failure code</returns>
		protected override int SetConnectionType()
		{
			Debug.WriteLine (nameof(Iec103S30SerialConnectionProxy) + ": " 
				+ "Setting up connection type to FennoZa S30 Serial.");
			return AIec103FileDll.Iec103SetS30SerialComm();
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="T:Studio.Data.Driver.Iec103.Iec103S30SerialConnectionProxy"/> class.
		/// </summary>
		/// <param name="element">parent DataS30SerialConnection element</param>
		public Iec103S30SerialConnectionProxy (DataSerialConnection element) : base (element)
		{
			// Assure that associationHelper is not initialized since it is not supported in S30 yet.
			AssociationHelper = null;
		}

		/// <summary>
		/// Applies connection setting.
		/// </summary>
		/// <returns>failure code</returns>
		public override int Setup ()
		{
			/// Call parent method to set other general parameters.
			/// Note that CS SerialConnectionProxy has additional parameters.

			if (SetParam ("Username", base.TypedData.Username) != 0)
				return -50;

			if (SetParam ("Password", base.TypedData.Password) != 0)
				return -51;

			return base.Setup ();
		}
		
		/// <summary>
		/// Tests the physical connection.
		/// </summary>
		public override bool Test()
		{
			/// Setting TestConnectionResultEnum type.
			mTestConnectionResult = TestConnectionResultEnum.eUnknown;

			int returnValue = 0;

			// Validate.
			if (Canceled)
				return false;
			
			// Call Setup procedure.
			// Note that Setup procedure in subclass may differ from the 
			// one in parent class.
			if (Setup() != 0)
			{
				return false;
			}

			try
			{
				returnValue = AIec103FileDll.Iec103S30CheckConnection();
			}
			catch (Exception ex) // Handle all managed exceptions.
			{
				Debug.WriteLine(nameof(Iec103S30SerialConnectionProxy) + "::"
					+ nameof(Test) + "():" + " Iec103S30CheckConnection() failed. Exception occured.");
				Debug.WriteLine(ex.Message);
				return false;
			}

			if (returnValue != 0)
			{
				Debug.WriteLine(nameof(Iec103S30SerialConnectionProxy) + "::"
					+ nameof(Test) + "():" + " Iec103S30CheckConnection() failed, error: " + returnValue);
				return false;
			}

			// SUCCESS:
			return true;
		}

		/// <summary>
		/// Sets up the connection.
		/// </summary>
		public override bool Open()
		{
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

			Debug.WriteLine (nameof(Iec103S30SerialConnectionProxy) + "::"
				+ nameof(Open) + "() IsConnectionOpened set to true.");
			mIsConnectionOpened = true;

			return true;
		}

		/// <summary>
		/// Closes the connection.
		/// </summary>
		public override bool Close()
		{
			int returnValue = -1;

			try
			{
				returnValue = AIec103FileDll.Iec103CloseConnection();
			}
			catch (Exception ex) // Handle all managed exceptions.
			{
				Debug.WriteLine (nameof(Iec103S30SerialConnectionProxy) + "::"
					+ nameof(AIec103FileDll.Iec103CloseConnection) + "() failed. Exception occured.");
				Debug.WriteLine (ex.Message);

				mIsConnectionOpened = false;
				return false;
			}
			
			if (returnValue != 0)
			{
				Debug.WriteLine (nameof(Iec103S30SerialConnectionProxy) + "::"
					+ nameof(AIec103FileDll.Iec103CloseConnection) + "() failed, error: " + returnValue);
				return false;
			}
			
			Debug.WriteLine (nameof(Iec103S30SerialConnectionProxy) + "::"
				+ nameof(AIec103FileDll.Iec103CloseConnection) + "().");
			mIsConnectionOpened = false;

			return base.Close();
		}
		
		/// <summary>
		/// Terminates connection.
		/// Note that this method is not supported in S30 connection.
		/// </summary>
		public override bool Terminate()
		{
			throw new NotSupportedException ("Terminate is not supported. S30 Serial Connection is not sustainable!");
		}
		
		/// <summary>
		/// Gets whether connection opened.
		/// </summary>
		public override bool IsConnectionOpened
		{
			get{
				return mIsConnectionOpened;
			}
		}
	}
}
