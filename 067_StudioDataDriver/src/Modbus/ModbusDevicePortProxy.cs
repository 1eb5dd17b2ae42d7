/*
 * Port proxy for Modbus devices that always reports the name "Modbus" and otherwise relies on its
 * base class, built from the port element.
 */
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Library;

namespace Studio.Data.Driver.Modbus
{
    public class ModbusDevicePortProxy : AbstractDevicePortProxy
    {
        public override string Name
        {
            get { return "Modbus"; }
        }

        public ModbusDevicePortProxy(DataDevicePort element) : base(element)
        {
            
        }
    }
}
