/*
 * Presents device measurements as a readout file whose values are refreshed by one bridge call per
 * cycle. Read first builds the possible settings collection, then runs the base read, and only
 * when both return 0 marks the file opened. CyclicReadoutIterationAtOnce refuses to run until then
 * and calls ModbusReadMeasures, while CyclicReadoutStep does nothing for a single setting.
 * ReleaseDescriptor and the managed release are empty.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.ExceptionServices;
using Studio.Data.Driver.Modbus;

namespace Studio.Data.Driver.File.Modbus
{
    public partial class AModbusReadoutFile : AFileReadout
    {
        #region Definitions
        private const Int32 MODBUS_OK = 0;
        private const Int32 MODBUS_NOT_SUPPORTED = 1;
        #endregion
        #region Members
        /// <summary>
        /// Set by a successful Read and returned by IsOpened.
        /// </summary>
        protected bool mIsOpened;
        #endregion
        #region Methods
        #region Constructor
        public AModbusReadoutFile()
		{
			Boolean bInitialized = false;
			try
			{
				this.mIsOpened = false;
				bInitialized = true;
			}
			finally
			{
				if (!bInitialized)
				{
					base.Dispose(true);
				}
			}
		}
		#endregion
		#region Private and IDisposable
		private void ReleaseManagedResources()
		{
		}
		#endregion
		#region EventFile Super Class Overrides
		/// <summary>
		/// If either step fails, its own code is returned unchanged and the file is left not
		/// opened.
		/// </summary>
		public override Int32 Read()
		{
            Int32 iRetVal = this.GeneratePosibleSettingsCollection();
            if (0 != iRetVal)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusReadoutFile::Read(): " + "Initialization of measurements failed.");
                return iRetVal;
            }
            iRetVal = base.Read();
            if (0 != iRetVal)
            {
                Int32 iErrorCode = iRetVal;
                System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusReadoutFile::Read(): " + "Error: Reading dro file or creating sellected collection failed:" + iErrorCode.ToString());
                return iRetVal;
            }
            this.mIsOpened = true;
            return 0;
        }

        /// <summary>
        /// Returns 0 without reading, so a per-setting cyclic read reports success but changes
        /// nothing.
        /// </summary>
        public override Int32 CyclicReadoutStep(ISetting setting)
        {
            return 0;
        }
        /// <summary>
        /// Returns -1 if the file is not opened, if the bridge call throws, or for any non-zero
        /// bridge code including not supported (1); it returns 0 only on success.
        /// </summary>
        protected override Int32 CyclicReadoutIterationAtOnce()
        {
            if (!(this.IsOpened()))
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusReadoutFile::CyclicReadoutIterationAtOnce(): " + "Error: Is not opened.");
                return -1;
            }
            Int32 iRetVal = -1;
            try
            {
                iRetVal = AModbusDll.ModbusReadMeasures();
            }
            catch (Exception pException)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusReadoutFile::CyclicReadoutIterationAtOnce(): " + pException.Message);
            }
            if (MODBUS_OK != iRetVal)
            {
                if (MODBUS_NOT_SUPPORTED != iRetVal)
                {
                    Int32 iDiagErrorCode = iRetVal;
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusReadoutFile::CyclicReadoutIterationAtOnce(): " + "AModbusDll::" + "ModbusReadMeasures()" + " failed [" + iDiagErrorCode.ToString() + "].");
                }
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusReadoutFile::CyclicReadoutIterationAtOnce(): " + "Error: is not MODBUS_OK;");
                iRetVal = -1;
            }
            return iRetVal;
        }

        public override void ReleaseDescriptor()
        {

        }
        #endregion
        #endregion
        #region Properties
        public override Boolean IsOpened()
        {
            return mIsOpened;
        }
        #endregion

        #region IDisposable members

        /// <summary>
        /// The finalizer path skips the empty managed release and goes straight to the base.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(Boolean disposing)
		{
			if (disposing)
			{
				try
				{
					this.ReleaseManagedResources();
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
		
        #endregion
    }
}
