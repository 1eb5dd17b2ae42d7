/*
 * Ethernet connection proxy for Modbus that reports protocol type 2. SetParam accepts any name and
 * value and returns 0 without storing them.
 */
using System;
using Studio.Data.Model.Configuration;
using Studio.Data.Model;
using Studio.Data.Library;
using Studio.Data.Model.Configuration.Connection;
using System.Runtime.InteropServices;

namespace Studio.Data.Driver.Modbus
{
    public class ModbusEthernetConnectionProxy : EthernetConnectionProxy
    {
		protected Int32 SetParam( String strName, String strValue )
		{
            return 0;
        }

        public override Int32 ProtocolType
        {
            get { return 2; }
        }

        public ModbusEthernetConnectionProxy(DataEthernetConnection element)
            : base(element)
        { // Start - constructor declaration
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool Test()
        { // Start - method
            // The Ethernet test always reports failure and Setup always returns -1, unlike the
            // modem and parallel proxies, which return true and 0.
            return (false);
        } // End - method

        public override int Setup()
        { // Start - method
            return (-1);
        } // End - method
    }
}
