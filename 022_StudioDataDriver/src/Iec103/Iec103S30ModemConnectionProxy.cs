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
	/// Iec103 S30 Modem Connection Proxy.
	/// </summary>
	public class Iec103S30ModemConnectionProxy : Iec103ModemConnectionProxy
	{
		public Iec103S30ModemConnectionProxy (DataModemConnection element) : base (element)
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
			/// Note that CS ModemConnectionProxy has additional parameters.

			if (SetParam ("Username", base.TypedData.Username) != 0)
				return -50;

			if (SetParam ("Password", base.TypedData.Password) != 0)
				return -51;

			return base.Setup ();
		}
		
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
				Debug.WriteLine(nameof(Iec103S30ModemConnectionProxy) + ": SetParam: '" + strName + "' = " + "********");
			}
			else
			{
				Debug.WriteLine(nameof(Iec103S30ModemConnectionProxy) + ": SetParam: '" + strName + "' = " + strValue);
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
			Debug.WriteLine(nameof(Iec103S30ModemConnectionProxy) + ": " 
				+ "Setting connection type to FennoZa S30 Modem.");
			return AIec103FileDll.Iec103SetS30ModemComm();
		}

		/// <summary>
		/// Test the physical connection.
		/// </summary>
		public override bool Test()
		{
			int returnValue = 0;
			/// Setting TestConnectionResultEnum type.
			mTestConnectionResult = TestConnectionResultEnum.eUnknown;

			/// Call Setup procedure.
			/// Note that Setup procedure in subclass may differ from the 
			/// one in parent class.
			
			returnValue = Setup();
			
			if (returnValue == -55)
			{
				mTestConnectionResult = TestConnectionResultEnum.eDevTest_NoAPI;
				return false;
			}
			else if (returnValue != 0)
			{
				return false;
			}

			/// Note: Dial is redundant here since the modem was dialed during the
			/// modem connection. The responsibility to dial is in Open() method.
			if (!IsModemConnectionEstablished() )
			{
				if (Canceled) return false;

				// On conversion failure dial will return error code.
				if (Dial() != 0)
					return false;
			}

			try
			{
				returnValue = AIec103FileDll.Iec103S30CheckConnection();
			}
			catch (Exception ex) // Handle all managed exceptions.
			{
				Debug.WriteLine(nameof(Iec103S30ModemConnectionProxy) + "::"
					+ nameof(Test) + "():" + " Iec103S30CheckConnection() failed. Exception occured.");
				Debug.WriteLine(ex.Message);
				return false;
			}

			if (returnValue != 0)
			{
				Debug.WriteLine(nameof(Iec103S30ModemConnectionProxy) + "::"
					+ nameof(Test) + "():" + " Iec103S30CheckConnection() failed, error: " + returnValue);
				return false;
			}

			// SUCCESS:
			return true;
		}
	}
}
