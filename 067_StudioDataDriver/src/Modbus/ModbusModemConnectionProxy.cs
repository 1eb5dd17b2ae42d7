/*
 * Modem connection proxy for Modbus that reports protocol type 2 and returns 0 from SetParam for
 * any name and value.
 */
using System;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Library;
using Studio.Data.Model.Configuration.Connection;
using System.Runtime.InteropServices;

namespace Studio.Data.Driver.Modbus
{
    public class ModbusModemConnectionProxy : ModemConnectionProxy
    {
        public ModbusModemConnectionProxy(DataModemConnection element) : base(element) { }// Start - constructor declaration

        protected Int32 SetParam( String strName, String strValue )
        {
			return 0;
        }


        public override Int32 ProtocolType
        {
            get { return 2; }
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool Test()
        { // Start - method

			// The test always reports success and Setup always returns 0, without touching the
			// modem.
			return (true);
        } // End - method

        public override Int32 Setup()
        { // Start - method	
			return (0);
        } // End - method
    }
}
