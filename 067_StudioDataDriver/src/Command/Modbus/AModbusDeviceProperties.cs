/*
 * Makes loading this Modbus command control depend on the Modbus bridge being ready, and answers
 * the relay date/time, address and password requests without doing any work. Load checks the
 * driver manager's bridge flag first and only then calls the base Load. Every return path removes
 * the indent that Load added and flushes the trace. Dispose passes to the base class in both of
 * its paths.
 */
using System;
using Studio.Data.Driver.Modbus;
using System.Diagnostics;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;


namespace Studio.Data.Driver.Command.Modbus
{
    public class AModbusDeviceProperties : AModbusCommandControl
    {
        public AModbusDeviceProperties(Library.Device.Connection.IConnectionProxy pConnection)
            : base(pConnection)
        { // Start - constructor declaration

        }
        
        [return: MarshalAs( UnmanagedType.U1 )]
        public override bool Load()
        {
            DateTime time ;
            Debug.Write(DateTime.Now.ToLongTimeString());
            Debug.WriteLine(" " + "Studio::Data::Driver::Command::Modbus::" + "AModbusDeviceProperties::" + "Load" + "()...");
            Debug.Indent();

            // The bridge check comes before base.Load, so nothing from the base class is loaded
            // while the library is not ready, and Load returns false.
            if( false == Studio.Data.Driver.Modbus.DriverManager.GetInstance().ModbusBridgeInitialized )
		    {
			    Debug.WriteLine( "Studio::Data::Driver::Command::Modbus::" + "AModbusDeviceProperties::" + "Load" + "(): " + "ModbusBridge library is not initialized." );
			    // Each early return must undo the Debug.Indent from the start of Load, or all
			    // later trace output stays indented one level deeper.
			    Debug.Unindent();
				time = DateTime.Now;
                Debug.Write(time.ToLongTimeString());
			    Debug.WriteLine( " " + "Studio::Data::Driver::Command::Modbus::" + "AModbusDeviceProperties::" + "Load" + "() end.");
			    Debug.Flush();
			    return( false );
		    }

            // If the base load fails, Load also returns false, using the same trace ending as the
            // bridge failure.
            if( false == base.Load() )
            {
                Debug.WriteLine( "Studio::Data::Driver::Command::Modbus::" + "AModbusDeviceProperties::" + "Load" + "(): " + "ADeviceCommandControlBase::Load() failed." );
                Debug.Unindent();
                time = DateTime.Now;
                Debug.Write(time.ToLongTimeString());
                Debug.WriteLine( " " + "Studio::Data::Driver::Command::Modbus::" + "AModbusDeviceProperties::" + "Load" + "() end.");
                Debug.Flush();
                return( false );
            }

            Debug.Unindent();
            time = DateTime.Now;
            Debug.Write(time.ToLongTimeString());
            Debug.WriteLine(" " + "Studio::Data::Driver::Command::Modbus::" + "AModbusDeviceProperties::" + "Load" + "() end.");
            Debug.Flush();
            return( true );
        }

		[return: MarshalAs( UnmanagedType.U1 )]
        public override bool SetDateTime( ValueType pDateTime )
        {
            // The date/time value is ignored, and the call always reports failure.
            return( false );
        } // End - virtual bool SetDateTime()

        [return: MarshalAs( UnmanagedType.U1 )]
        public override bool SetRelayAddress( int iAddress )
        {
            return( false );
        }
        [return: MarshalAs( UnmanagedType.U1 )]
        public override bool FetchRelayPasswordLevels()
        {
            // Unlike the other relay operations here, fetching password levels reports success
            // even though nothing is fetched.
            return( true ) ;
        }
        
		[return: MarshalAs( UnmanagedType.U1 )]
        public override bool SetRelayPasswordControl( int iLevel ) 
        {
            return( false );
        }

        public override Library.Device.Command.ChangePasswordEnum SetRelayPassword( int iLevel, String strNewPassword, [param: MarshalAs( UnmanagedType.U1 )]bool defaultPasswordAllowed )
        {
            // Changing a password is always answered with the enum value eUnsupprotedOperation,
            // whatever level and password are given.
            return( Studio.Data.Library.Device.Command.ChangePasswordEnum.eUnsupprotedOperation );
        }
        #region AModbusDeviceProperties class - Protected members methods()
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([param: MarshalAs( UnmanagedType.U1 )]bool A_0)
        {
            // Both branches end in base.Dispose with the same flag, and the try block is empty, so
            // this class releases nothing of its own.
            if ( true == A_0 ) // if ( A_0 == true ) - true means Dispose( true )) (__dtor)
		    {
			    try
			    { // Start - try
			    } // End - try
			    finally
			    { // Start - finally block
				    // As Long As We Are In __dtor, Call Base __dtor
				    base.Dispose( A_0 );
			    } // End - finally block
		    } // End - if ( true == A_0 ) - true means Dispose( true )) (__dtor)
		    else // if ( A_0 == false ) - false means Finalize()
		    {
			    base.Dispose( false );
		    } // End - else
        }

		#endregion

        #region AModbusDeviceProperties class - Protected, Private methods()
        #endregion
        #region AModbusDeviceProperties class - Private helper methods()
        #endregion
        #region AModbusDeviceProperties class - Destructor()
        #endregion

    } // End - AModbusDeviceProperties class
}
