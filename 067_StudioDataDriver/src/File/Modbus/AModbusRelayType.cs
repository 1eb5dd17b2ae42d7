/*
 * A Modbus relay type that owns a bridge device iterator, reports protocol type 2 and holds the
 * collection of its models. The iterator pointer is assigned from outside through TypeIterator and
 * serves as the starting point when AModbusRelayModelCollection walks the models. On both explicit
 * dispose and finalization the pointer is passed to ModbusDeviceIterDestroy.
 */
using System;
using System.Runtime.CompilerServices;
using System.Diagnostics;
using System.Runtime.ExceptionServices;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Driver.Modbus;
using Studio.Globalization;
using Studio.Data.Library.Device.Command;
using Studio.Data.Driver.File;

namespace Studio.Data.Driver.File.Modbus
{
    public class AModbusRelayType : ARelayType
    {
        #region Protected members

        /// <summary>
        /// The owned bridge iterator; it is null until a type collection assigns a copy.
        /// </summary>
        protected unsafe ModbusDeviceIterator* m_pDevIter;

        #endregion

        /// <summary>
        /// The class constructor.
        /// </summary>
        public unsafe AModbusRelayType()
        {
            m_pDevIter = null;

            // bConstructed becomes true only after the models collection exists. If creating it
            // throws, the finally runs base.Dispose(true) and the exception still propagates.
            bool bConstructed = false;
            try
            {
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" Studio::Data::Driver::File::Modbus::AModbusRelayType::AModbusRelayType()...");
                Debug.Indent();

                // The constructor only passes this type in as the parent; the models are read
                // later by the collection's LoadCollection.
                m_pModelsCollection = new AModbusRelayModelCollection(this);

                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" Studio::Data::Driver::File::Modbus::AModbusRelayType::AModbusRelayType() end.");
                Debug.Flush();

                bConstructed = true;
            }
            finally
            {
                if (!bConstructed)
                {
                    base.Dispose(true);
                }
            }
        }

        #region Private methods

        /// <summary>
        /// Releases the resources when the object is disposed explicitly.
        /// </summary>
        private void ReleaseResources()
        {
            Debug.WriteLine ("Studio::Data::Driver::File::Modbus::AModbusRelayType::~AModbusRelayType(): " +
                                "~Type name: " + Name);
            CleanUpUnmanagedResources();
        }

        /// <summary>
        /// Finalizer. Supposed to clean up the unmanaged composition members.
        /// </summary>
        private unsafe void CleanUpUnmanagedResources()
        {
            Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusRelayType::!AModbusRelayType(): " +
                                "!Type name: " + Name);
            int iRet1 = -1;
 
            try
            {
                // Runs on both dispose paths. An exception is logged and swallowed, so base
                // disposal still follows.
                iRet1 = AModbusDll.ModbusDeviceIterDestroy(TypeIterator);
            }
            catch (Exception excp)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusRelayType::!AModbusRelayType(): " +
                                    excp.Message);
            }
            // Codes other than bTrue or bFalse are logged, including the -1 left after an
            // exception.
            if ((int)ModbusBool.EnumType.bTrue != iRet1 && (int)ModbusBool.EnumType.bFalse != iRet1)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusRelayType::!AModbusRelayType(): " +
                                "" + "AModbusDll::" + "ModbusDeviceIterDestroy(this->TypeIterator)" + " failed [" + iRet1 + "].");
            }
        }

        #endregion
        #region Public properties

        /// <summary>
        /// Assigning a pointer makes this object responsible for destroying it on dispose. The
        /// setter does not free a pointer held earlier.
        /// </summary>
        public unsafe ModbusDeviceIterator* TypeIterator
        {
            get
            {
                return m_pDevIter;
            }
            set
            {
                m_pDevIter = value;
            }
        }

        /// <summary>
        /// A constant 2 for every Modbus type.
        /// </summary>
        public override int ProtocolType
        {
            get
            {
                return 2;
            }
        }
        #endregion

        #region Protected methods

        /// <summary>
        /// Both paths reach CleanUpUnmanagedResources; the explicit path goes through
        /// ReleaseResources. Both paths end in base.Dispose inside a finally.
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
                    // Finalize the base class:
                    base.Dispose(bDisposing);
                }
            }
            else
            {
                try
                {
                    CleanUpUnmanagedResources();
                }
                finally
                {
                    // Finalize the base class:
                    base.Dispose(bDisposing);
                }
            }
        }

        #endregion
    }
}
