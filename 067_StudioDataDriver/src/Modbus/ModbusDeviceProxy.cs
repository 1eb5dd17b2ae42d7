/*
 * Device proxy that reports the protocol as "Modbus" and passes the device model through unchanged
 * from its base class. It implements IDisposable with a protected virtual Dispose(bool) that
 * releases nothing itself.
 */
using System;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using System.Runtime.InteropServices;

namespace Studio.Data.Driver.Modbus
{    
	public class ModbusDeviceProxy : AbstractDeviceProxy, IDisposable
	{
        public override string DeviceProtocol
        {
            get
            {
                return "Modbus";
            }
        }
		public override string DeviceModel
		{
			get
			{
				return base.DeviceModel ;
			} // End - get
		}

		public ModbusDeviceProxy(DataDevice element)
			: base( element )
		{

		}
		
        public override void Validate()
        {
            throw new Exception("not implemented");
        }

        protected virtual void Dispose([param: MarshalAs( UnmanagedType.U1 )]bool A_0)
		{
		}

		public void Dispose()
		{
			// The finalizer is suppressed after Dispose(true), so an override that frees resources
			// must do it on the true path.
			Dispose( true );
			GC.SuppressFinalize( this );
		}
	}
}
