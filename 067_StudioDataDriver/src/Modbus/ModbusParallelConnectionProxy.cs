/*
 * Parallel connection proxy for Modbus that reports protocol type 2 and returns 0 from SetParam
 * without storing anything. Test always succeeds and Setup always returns 0.
 */
using System;
using Studio.Data.Model.Configuration;
using Studio.Data.Model;
using Studio.Data.Library;
using Studio.Data.Model.Configuration.Connection;
using System.Runtime.InteropServices;

namespace Studio.Data.Driver.Modbus
{
	public class ModbusParallelConnectionProxy : ParallelConnectionProxy
	{
		protected Int32 SetParam(String strName, String strValue)
		{
			return( 0 );
		}

		private String m_strPassword ;

		public override Int32 ProtocolType
		{
			get { return 2; }
		}

		public ModbusParallelConnectionProxy( DataParallelConnection element )
		: base( element )
		{ // Start - constructor declaration
			// A null or empty password in the connection data is replaced with "AAAA" when the
			// proxy is built, so later readers always see a non-empty password.
			if( null == TypedData.Password || String.Empty == TypedData.Password )
			{
				TypedData.Password = "AAAA";
			}
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public override bool Test()
		{ // Start - method
			return (true);
		} // End - method

		public override Int32 Setup()
		{ // Start - method	
			return (0);
		} // End - method
	}
}
