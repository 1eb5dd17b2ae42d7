/*
 * A Modbus relay model that owns a bridge model iterator. The iterator pointer is assigned from
 * outside through ModelIterator; the model collection hands each model its own copy. On both
 * explicit dispose and finalization the pointer is passed to AModbusDll.ModbusModelIterDestroy.
 * Construction creates the model's language collection.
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
    public class AModbusRelayModel : ARelayModel
    {
        #region Protected members

        /// <summary>
        /// The bridge iterator for this model. This object destroys whatever pointer it holds when
        /// it is disposed.
        /// </summary>
        protected unsafe ModbusModelIterator* m_pModelIter;

        #endregion

        /// <summary>
        /// The class constructor.
        /// </summary>
        /// <param name="pParent">A pointer to the parent ARelayType object.</param>
        public AModbusRelayModel(ARelayType pParent)
            : base(pParent)
        {
            // bConstructed becomes true only after the language collection exists. The finally
            // therefore runs base.Dispose(true) only when construction threw, and the exception
            // still propagates.
            bool bConstructed = false;
            try
            {
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" Studio::Data::Driver::File::Modbus::AModbusRelayModel::AModbusRelayModel()...");
                Debug.Indent();

                m_pLanguagesCollection = new AModbusLangDescCollection(this);

                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" Studio::Data::Driver::File::Modbus::AModbusRelayModel::AModbusRelayModel() end.");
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
            // On explicit dispose this step only adds a log line; the unmanaged step below does
            // the actual release.
            Debug.WriteLine ("Studio::Data::Driver::File::Modbus::AModbusRelayModel::~AModbusRelayModel(): " +
                                "~Model name: " + Name);

            CleanUpUnmanagedResources();
        }

        /// <summary>
        /// Finalizer. Supposed to clean up the unmanaged composition members.
        /// </summary>
        private unsafe void CleanUpUnmanagedResources()
        {
            Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusRelayModel::!AModbusRelayModel(): " +
                                "!Model name: " + Name);

            int iRet1 = -1;
 
            try
            {
                // Runs on explicit dispose and on finalization. A bridge exception is logged and
                // not rethrown, so disposal continues into the base.
                iRet1 = AModbusDll.ModbusModelIterDestroy(ModelIterator);
            }
            catch (Exception excp)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusRelayModel::!AModbusRelayModel(): " +
                                    excp.Message);
            }
            // Only codes other than bTrue or bFalse are logged as failures, including the -1 left
            // after an exception.
            if ((int)ModbusBool.EnumType.bTrue != iRet1 && (int)ModbusBool.EnumType.bFalse != iRet1)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusRelayModel::!AModbusRelayModel(): " +
                                "" + "AModbusDll::" + "ModbusModelIterDestroy(this->ModelIterator)" + " failed [" + iRet1 + "].");
            }
        }

        #endregion

        #region Public properties

        /// <summary>
        /// Assigning a pointer makes this object responsible for destroying it. The setter itself
        /// does not destroy a pointer held earlier.
        /// </summary>
        public unsafe ModbusModelIterator* ModelIterator
        {
            get
            {
                return m_pModelIter;
            }
            set
            {
                m_pModelIter = value;
            }
        }

        #endregion

        #region Protected methods

        /// <summary>
        /// Both paths reach CleanUpUnmanagedResources; the explicit path goes through
        /// ReleaseResources. Both paths reach base.Dispose through a finally, so the base cleanup
        /// runs even if the local step throws.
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
