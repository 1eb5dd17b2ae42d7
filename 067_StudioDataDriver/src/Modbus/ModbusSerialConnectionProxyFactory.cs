/*
 * Builds Modbus serial connection proxies. Create wraps a DataSerialConnection element in a
 * ModbusSerialConnectionProxy and returns null for any other element. SupportedType extends the
 * base factory's type string.
 */
using System;
using System.Diagnostics;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Library.Connection;


namespace Studio.Data.Driver.Modbus
{
    public class ModbusSerialConnectionProxyFactory : SerialConnectionProxyFactory
    {
        public ModbusSerialConnectionProxyFactory() 
        {
        }

        #region Public methods

        public override IElementProxy Create(IElement element)
        {
            // The as-cast yields null for a null element or for an element of another type, so
            // both cases reach the null return below.
            Studio.Data.Model.Configuration.Connection.DataSerialConnection pElement = element as Studio.Data.Model.Configuration.Connection.DataSerialConnection;
            if (pElement != null)
            {
                Debug.WriteLine("ModbusSerialConnectionProxyFactory::Create(): new ModbusSerialConnectionProxy instance created.");
                return new ModbusSerialConnectionProxy(pElement);
            }
            Debug.WriteLine("ModbusSerialConnectionProxyFactory::Create(): new ModbusSerialConnectionProxy instance is not created.");
            return null;
        }
        #endregion

        #region Public properties

        public override string SupportedType
        {
            get
            {
                // Appends ",2" to the base value: a base SupportedType of "A" becomes "A,2".
                return(String.Format("{0},2",base.SupportedType));
            }
        }

        #endregion
    }
}
