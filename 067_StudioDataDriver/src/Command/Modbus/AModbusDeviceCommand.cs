/*
 * Wraps one bridge command id as a device command: the id is fixed at construction, and Execute
 * sends it through AModbusDll.ModbusCommandExecute. When the bridge is not initialized, Execute
 * returns false without a bridge call. Otherwise it treats a bTrue or bFalse return as success and
 * any other code as failure, including -1 after a caught exception.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Driver.Command;
using Studio.Data.Driver.Modbus;

namespace Studio.Data.Driver.Command.Modbus
{
    public class AModbusDeviceCommand : DataDeviceCommand
    {
        public enum Error
        {
            OK,

            LibraryNotInitialized
        };

        /// <summary>
        /// The bridge command id that Execute sends; it is expected to be zero or greater.
        /// </summary>
        private int m_CommandId;

        public AModbusDeviceCommand
        (
            DataDeviceCommandControlBase pParent,
            string strName,
            IConnectionProxy pConnection,
            int CommandId
        )
            : base(pParent, strName, pConnection)
        {
            m_CommandId = CommandId;
        }

        /// <summary>
        /// Explicit dispose runs the local release step and then base.Dispose(true). The base call
        /// sits in a finally, so it still runs if the release throws. The finalizer path goes
        /// straight to the base.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool bDisposing)
        {
            if (bDisposing)
            {
                try
                {
                    ReleaseResources();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                base.Dispose(false);
            }

        }

        #region Private methods

        private void ReleaseResources()
        {
        }

        #endregion

        public override unsafe bool Execute(int iCommand)
        {
            Debug.Write(DateTime.Now.ToLongTimeString());
            Debug.WriteLine(" Studio::Data::Driver::Command::Modbus::AModbusDeviceCommand::Execute()...");
            Debug.Indent();

            // When the bridge library is not initialized the method returns false, since
            // nothing ran.
            if (!DriverManager.GetInstance().ModbusBridgeInitialized)
            {
                Debug.WriteLine("Studio::Data::Driver::Command::Modbus::AModbusDeviceCommand::Execute(): ModbusBridge library is not initialized.");
                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" Studio::Data::Driver::Command::Modbus::AModbusDeviceCommand::Execute() end.");
                Debug.Flush();

                return (false);
            }

            #region Checking the method parameters and state:

            // This check only feeds Debug.Assert, which is removed from release builds. In release
            // builds a negative id still reaches the bridge.
            bool bSafetyCheck = ((this.m_CommandId >= 0) ? true : false);

            Debug.Assert(false != bSafetyCheck);

            #endregion
            /////////////////////////////////////////////////////////////////////////

            int iResult = -1;
            try
            {
                // Sends the id stored at construction, with a null second argument.
                iResult = AModbusDll.ModbusCommandExecute(this.m_CommandId, null);// wait for OK response
            }
            catch (Exception excp)
            {
                Debug.WriteLine("Studio::Data::Driver::Command::Modbus::AModbusDeviceCommand::Execute(): " + excp.Message);
            }
            if ((int)ModbusBool.EnumType.bTrue != iResult && (int)ModbusBool.EnumType.bFalse != iResult)
            {
                Debug.WriteLine("Studio::Data::Driver::Command::Modbus::AModbusDeviceCommand::Execute(): " +
                                "" + "AModbusDll::" + "ModbusCommandExecute(this->m_CommandId, 0)" +
                                " failed [" + iResult + "].");
                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" Studio::Data::Driver::Command::Modbus::AModbusDeviceCommand::Execute() end.");
                Debug.Flush();

                return (false);
            }
            /////////////////////////////////////////////////////////////////////////////
            Debug.Unindent();
            Debug.Write(DateTime.Now.ToLongTimeString());
            Debug.WriteLine(" Studio::Data::Driver::Command::Modbus::AModbusDeviceCommand::Execute() end.");
            Debug.Flush();

            return (true);
        }
    }
}
