/*
 * Pulls a device's events through the native Modbus bridge into a file, then reads that file into
 * an in-memory list of AModbusEvent objects. Download checks that the bridge is initialized,
 * destroys any open descriptor, initializes the bridge for the model id, runs the extract into
 * FilePath/FileName and then calls Read. Each failure is mapped to an Error value returned as
 * Int32. The open descriptor is FileId, where 0 or more counts as open; ReleaseDescriptor destroys
 * it and puts it back to -1. IsReadPermited and managed disposal work as a pair on the counter
 * kept by AFileRestricted.
 */
using System;
using System.Diagnostics;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using Studio.Data.Driver.Modbus;

namespace Studio.Data.Driver.File.Modbus
{
    /// <summary>
    /// A plain list of events; EventsCollection exposes it as a non-generic IList.
    /// </summary>
    [DefaultMember("Item")]
    class AModbusEventsCollection : List<AModbusEvent>
    {
    }
    public partial class AModbusEventFile : EventsFile
    {
        #region Defintions
        /// <summary>
        /// Result codes of this class's operations, returned cast to Int32, where 0 means success.
        /// They are separate from the bridge's own return codes below, even though NotSupported
        /// shares the value 1.
        /// </summary>
        public enum Error
        {
            OK = 0,
            NotSupported = 1,
            InvalidParams = 2,
            ReadFailed = 3,
            BuildingCollectionFailed = 4,
            LibraryNotInitialized = 5,
            InternalError = 6,
            ExtractFailed = 7,
            MaxReadFilesAchieved = 8
        };

        /// <summary>
        /// Return codes from AModbusDll calls: 0 is success and 1 means not supported, which is
        /// logged with less detail than other failures.
        /// </summary>
        private const Int32 MODBUS_OK = 0;
        private const Int32 MODBUS_NOT_SUPPORTED = 1;

        #endregion
        #region Members
        #region Private members
        /// <summary>
        /// Set by IsReadPermited to the restriction flag of the last permitted read; when true, the
        /// managed release decreases the read monitor's counter once.
        /// </summary>
        private bool mDecreaseMaxReadCounter;
        private AFileRestricted mReadMonitor;
        private AModbusEventsCollection m_pEventsCollection;
        /// <summary>
        /// Bridge descriptor of the extracted events; -1 means none, and IsOpened tests for a value
        /// of 0 or more.
        /// </summary>
        private int m_FileId;
        private string m_strVersion;
        private string m_strRelayIdent;
        #endregion
        #endregion
        #region Methods
        #region Protected Methods

        /// <summary>
        /// Both helpers forward to static methods of AModbusMonitor, so the section is not tied to
        /// this instance.
        /// </summary>
        protected void EnterMonitorSection()
        {
            AModbusMonitor.EnterMonitorSection();
        }

        protected void ExitMonitorSection()
        {
            AModbusMonitor.ExitMonitorSection();
        }

        #endregion

        #region Public Methods


		#region Constructor
		public AModbusEventFile()
		{
			this.m_FileId = -1;
			// If any step below throws, bInitialized stays false and the finally block runs the
			// base disposal before the exception leaves the constructor.
			Boolean bInitialized = false;
			try
			{
				this.m_pEventsCollection = new AModbusEventsCollection();
				this.mReadMonitor = new AFileRestricted();
				this.mDecreaseMaxReadCounter = false;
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

		#region Private Methods
		/// <summary>
		/// Order matters: events are cleared first, then the descriptor and model id are released,
		/// and only then is the read counter decreased, if this instance was granted a restricted
		/// read.
		/// </summary>
		private void ReleaseManagedResources()
		{
            this.Clear();
            if (null != (this.m_pEventsCollection as IDisposable))
            {
                (this.m_pEventsCollection as IDisposable).Dispose();
            }
            this.ReleaseUnmanagedResources();
            if (this.mDecreaseMaxReadCounter)
            {
                this.mReadMonitor.DecreaseCounter();
            }
		}

		/// <summary>
		/// Also runs on the finalizer path. The model id reset is attempted even when no descriptor
		/// is open, and a throwing bridge call is only logged, so disposal continues.
		/// </summary>
		private void ReleaseUnmanagedResources()
		{
            this.ReleaseDescriptor();
            try
            {
                AModbusDll.ModbusResetModelId();
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::!AModbusEventFile(): " + exc.Message);
            }
		}
		#endregion

		#region EventFile Super Class Overrides
        /// <summary>
        /// Delegates to the Read overload that takes a flag, passing true.
        /// </summary>
        public override Int32 Read()
        {
            return this.Read(true);
        }

        /// <summary>
        /// Asks this file's AFileRestricted monitor whether another read may start. The flag is
        /// remembered only when the answer is yes, so a refused request never leads to a counter
        /// decrease at disposal; a later permitted call overwrites the earlier flag.
        /// </summary>
        public Boolean IsReadPermited(Boolean readRestricted)
        {
            var result = this.mReadMonitor.IsReadPermited(readRestricted);
            if (result)
            {
                this.mDecreaseMaxReadCounter = readRestricted;
            }
            return result;
        }

        /// <summary>
        /// Writing back to the device is not offered; this always returns NotSupported (1).
        /// </summary>
        public override Int32 Write()
        {
            return (Int32)AModbusEventFile.Error.NotSupported;
        }

        /// <summary>
        /// Returns LibraryNotInitialized (5) with no bridge call if the bridge is down, and
        /// InvalidParams (2) for an empty path. It returns ExtractFailed (7) if the extract gives a
        /// non-zero code and ReadFailed (3) if the follow-up Read fails. OK (0) comes back both on
        /// success and when the process was canceled after extracting.
        /// </summary>
        unsafe public override Int32 Download()
        {
            DateTime date;
            Int32 iRetVal = -1;
            String pstrFilePath;

            Exception pException = null;
            Debug.Write(DateTime.Now.ToLongTimeString());
            Debug.WriteLine(" Studio::Data::Driver::File::Modbus::AModbusEventFile::Download()...");
            Debug.Indent();
            if (!DriverManager.GetInstance().ModbusBridgeInitialized)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::Download(): " + "ModbusBridge library is not initialized.");
                Debug.Unindent();
                date = DateTime.Now;
                Debug.Write(date.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusEventFile::Download" + "() end.");
                Debug.Flush();
                return (Int32)AModbusEventFile.Error.LibraryNotInitialized;
            }

            iRetVal = -1;
            pstrFilePath = String.Empty;

            // The asserts work only in debug builds; in release, the name and path go on to
            // Path.Combine unchecked.
            Debug.Assert(!String.IsNullOrEmpty(this.FileName));
            Debug.Assert(!String.IsNullOrEmpty(this.FilePath));
            pstrFilePath = Path.Combine(this.FilePath, this.FileName);

            if (String.IsNullOrEmpty(pstrFilePath))
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::Download(): " + "Full file path is null or empty.");
                Debug.Unindent();
                date = DateTime.Now;
                Debug.Write(date.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusEventFile::Download" + "() end.");
                Debug.Flush();
                return (Int32)AModbusEventFile.Error.InvalidParams;
            }
            Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::Download(): " + "Extracting to a file: " + pstrFilePath);
            // Any descriptor left from an earlier download is destroyed before the new extract, so
            // the old descriptor is not kept once new data is extracted.
            this.ReleaseDescriptor();
            iRetVal = -1;
            // A failed or throwing model id initialization is only logged, and a throw leaves the
            // code at -1. The extract below is still attempted, and its result decides the
            // outcome.
            try
            {
                iRetVal = AModbusDll.ModbusInitModelId(this.ModelID);
            }
            catch (Exception exc)
            {
                pException = exc;
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::Download(): " + pException.Message);
            }
            if (MODBUS_OK != iRetVal)
            {
                if (MODBUS_NOT_SUPPORTED != iRetVal)
                {
                    Int32 iDiagErrorCode = iRetVal;
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::Download(): " + "AModbusDll::" + "ModbusInitModelId(this->ModelID)" + " failed [" + iDiagErrorCode.ToString() + "].");
                }
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::Download(): " + "ModbusInitModelId() failed: propably ModbusBridgeEnv is not inited yet.");
            }
            // The full path is copied into unmanaged memory as a null-terminated ANSI string and
            // passed as a raw pointer, with no progress descriptor.
            iRetVal = this.CallBridge_ExtractEvents(String.IsNullOrEmpty(pstrFilePath) ? null : (sbyte*)Marshal.StringToHGlobalAnsi(pstrFilePath).ToPointer(), null);
            // Cancellation is checked before the extract result, so a canceled run returns OK even
            // if the extract failed, and Read is skipped.
            if (this.IsProccessCanceled())
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::Download(): " + "Operation canceled.");
                Debug.Unindent();
                date = DateTime.Now;
                Debug.Write(date.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusEventFile::Download" + "() end.");
                Debug.Flush();
                return (Int32)AModbusEventFile.Error.OK;
            }
            if (MODBUS_OK != iRetVal)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::Download(): " + "ModbusDeviceExtractEvents() failed [" + iRetVal + "].");
                Debug.Unindent();
                date = DateTime.Now;
                Debug.Write(date.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusEventFile::Download" + "() end.");
                Debug.Flush();
                return (Int32)AModbusEventFile.Error.ExtractFailed;
            }
            Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::Download(): " + "ModbusDeviceExtractEvents() successed.");
            // The extracted file is parsed only after a successful extract. Any non-zero Read
            // result becomes ReadFailed, and the specific code appears only in the debug log.
            iRetVal = this.Read();
            if ((Int32)AModbusEventFile.Error.OK != iRetVal)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::Download(): " + "Read() failed [" + iRetVal + "].");
                Debug.Unindent();
                date = DateTime.Now;
                Debug.Write(date.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusEventFile::Download" + "() end.");
                Debug.Flush();
                return (Int32)AModbusEventFile.Error.ReadFailed;
            }
            Debug.Unindent();
            date = DateTime.Now;
            Debug.Write(date.ToLongTimeString());
            Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusEventFile::Download" + "() end.");
            Debug.Flush();
            return (Int32)AModbusEventFile.Error.OK;
        }

        /// <summary>
        /// All filter arguments are ignored; this always performs a full Download.
        /// </summary>
        public override Int32 DownloadEvents(int numberOfEvents, bool startWithLatest, DateTime dateFrom, DateTime dateTo)
        {
            return Download();
        }

        /// <summary>
        /// Sending events to the device is not offered; this always returns NotSupported (1).
        /// </summary>
        public override Int32 Upload()
        {
            return (Int32)AModbusEventFile.Error.NotSupported;
        }

        /// <summary>
        /// Does nothing when no descriptor is open. Otherwise FileId is reset to -1 whatever
        /// ModbusEventsDestroy returns or throws, so later calls do not retry a failed destroy.
        /// </summary>
        public override void ReleaseDescriptor()
        {
            if (this.IsOpened())
            {
                Int32 iRetVal = -1;
                try
                {
                    iRetVal = AModbusDll.ModbusEventsDestroy(this.FileId);
                }
                catch (Exception exc)
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::ReleaseDescriptor(): " + exc.Message);
                }
                if (MODBUS_OK != iRetVal)
                {
                    if (MODBUS_NOT_SUPPORTED != iRetVal)
                    {
                        Int32 iDiagErrorCode = iRetVal;
                        Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::ReleaseDescriptor(): " + "AModbusDll::" + "ModbusEventsDestroy(this->FileId)" + " failed [" + iDiagErrorCode.ToString() + "].");
                    }
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::ReleaseDescriptor(): " + "ModbusEventsDestroy() failed. Can't release file descriptor.");
                }
                else
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::ReleaseDescriptor(): " + "ModbusEventsDestroy() suceessed. File descriptor released.");
                }
                this.m_FileId = -1;
            }
        }
        #endregion
        #endregion
        #endregion
        #region Properties
        public int FileId { get { return this.m_FileId; } }
        /// <summary>
        /// Any FileId of 0 or more counts as open; the constructor and ReleaseDescriptor both leave
        /// it at -1.
        /// </summary>
        public override Boolean IsOpened()
        {
            Int32 iRetVal = (this.FileId >= 0 ? 1 : 0);
            return (iRetVal != 0);
        }
        #region EventFile overrided properties
        public override IList EventsCollection
        {
            get
            {
                return this.m_pEventsCollection;
            }
        }
        /// <summary>
        /// Uses the relay identification string as the file's description.
        /// </summary>
        public override string Description
        {
            get
            {
                return RelayIdent;
            }
        }
        /// <summary>
        /// Empties the event list but keeps the list object itself; the removed AModbusEvent
        /// objects are not disposed here.
        /// </summary>
        public void Clear()
        {
            if (null != this.m_pEventsCollection)
            {
                this.m_pEventsCollection.Clear();
            }
        }
        #endregion
        public string Version { get { return this.m_strVersion; } }
        public string RelayIdent { get { return this.m_strRelayIdent; } }
        #endregion

        #region Override _Extender
        /// <summary>
        /// Returns true only when ModbusCheckEventsSupport returns 0. A throwing call leaves the
        /// code at -1 and so reports not supported, as any other code does; code 1 skips the extra
        /// failure log line.
        /// </summary>
        public override Boolean IsFileSupported()
        {
            Int32 iRetVal = -1;
            try
            {
                iRetVal = AModbusDll.ModbusCheckEventsSupport(this.ModelID);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::IsFileSupported(): " + exc.Message);
            }
            switch (iRetVal)
            {
                case MODBUS_OK:
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::IsFileSupported(): " + "Extracting Events is supported.");
                    return true;

                default:
                    if (MODBUS_NOT_SUPPORTED != iRetVal)
                    {
                        Int32 iDiagErrorCode = iRetVal;
                        Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::IsFileSupported(): " + "AModbusDll::" + "ModbusCheckEventsSupport(this->ModelID)" + " failed [" + iDiagErrorCode.ToString() + "].");
                    }

                    break;

            }
            Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::IsFileSupported(): " + "Extracting Events is NOT supported.");
            return false;
        }
        #endregion
        #region Private
        unsafe private Int32 AddEventLines(AModbusEvent pEvent, global::ModbusEventsItemDescription* pItemDesc)
        {
            String pstrLine = null;
            uint uiLineIndex;
            Exception pException = null;
            DateTime date;

            date = DateTime.Now;
            Debug.Write(date.ToLongTimeString());
            Debug.WriteLine(" Studio::Data::Driver::File::Modbus::AModbusEventFile::AddEventLines()...");
            Debug.Indent();
            if (!DriverManager.GetInstance().ModbusBridgeInitialized)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::AddEventLines(): " + "ModbusBridge library is not initialized.");
                Debug.Unindent();
                date = DateTime.Now;
                Debug.Write(date.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusEventFile::AddEventLines" + "() end.");
                Debug.Flush();
                return (Int32)AModbusEventFile.Error.LibraryNotInitialized;
            }
            Debug.Assert(null != pEvent);
            if (null == pEvent)
            {
                return -1;
            }
            Debug.Assert(null != pItemDesc);
            if (null == pItemDesc)
            {
                return -1;
            }
            Debug.Assert(true);
            pstrLine = String.Empty;
            for (uiLineIndex = 0; uiLineIndex < (uint)pItemDesc->LinesCount; ++uiLineIndex)
            {
                // If a fetch throws, pstrLine keeps the text from the previous iteration (empty on
                // the first) and that text is still added, so each iteration adds exactly one
                // entry.
                try
                {
                    pstrLine = new string(AModbusDll.ModbusEventsGetItemLineAt(this.FileId, pEvent.Index, uiLineIndex));
                }
                catch (Exception exc)
                {
                    pException = exc;
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::AddEventLines(): " + pException.Message);
                }
                if (String.IsNullOrEmpty(pstrLine))
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::AddEventLines(): " + "\t+ <empty line>");
                }
                else
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::AddEventLines(): " + "\t+ '" + pstrLine + "'");
                }
                pEvent.LinesCollection.Add(pstrLine);
            }
            Debug.Unindent();
            date = DateTime.Now;
            Debug.Write(date.ToLongTimeString());
            Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusEventFile::AddEventLines" + "() end.");
            Debug.Flush();
            return (Int32)AModbusEventFile.Error.OK;
        }

        /// <summary>
        /// Thin wrapper around ModbusDeviceExtractEvents that returns the bridge's raw code: 0 on
        /// success, 1 if not supported, -1 if the call threw, or LibraryNotInitialized (5) when the
        /// bridge is down. Callers have to treat any non-zero value as failure, as Download does.
        /// </summary>
        unsafe private Int32 CallBridge_ExtractEvents(sbyte* pFP, global::ModbusProgressDesc* progress)
        {
            Int32 iRetVal;
            DateTime date;
            Int32 iDiagErrorCode;
            date = DateTime.Now;
            Debug.Write(date.ToLongTimeString());
            Debug.WriteLine(" Studio::Data::Driver::File::Modbus::AModbusEventFile::CallBridge_ExtractEvents()...");
            Debug.Indent();
            if (!DriverManager.GetInstance().ModbusBridgeInitialized)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::CallBridge_ExtractEvents(): " + "ModbusBridge library is not initialized.");
                Debug.Unindent();
                date = DateTime.Now;
                Debug.Write(date.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusEventFile::CallBridge_ExtractEvents" + "() end.");
                Debug.Flush();
                return (Int32)AModbusEventFile.Error.LibraryNotInitialized;
            }
            iRetVal = -1;
            try
            {
                iRetVal = AModbusDll.ModbusDeviceExtractEvents(pFP, progress);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::CallBridge_ExtractEvents(): " + exc.Message);
            }
            if ((MODBUS_OK != iRetVal) && (MODBUS_NOT_SUPPORTED != iRetVal))
            {
                iDiagErrorCode = iRetVal;
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::CallBridge_ExtractEvents(): " + "AModbusDll::" + "ModbusDeviceExtractEvents(pFP, progress)" + " failed [" + iDiagErrorCode.ToString() + "].");
            }
            iDiagErrorCode = iRetVal;
            Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::CallBridge_ExtractEvents(): " + "after ModbusDeviceExtractEvents() call [retval: " + iDiagErrorCode.ToString() + "];");
            Debug.Unindent();
            date = DateTime.Now;
            Debug.Write(date.ToLongTimeString());
            Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusEventFile::CallBridge_ExtractEvents" + "() end.");
            Debug.Flush();
            return iRetVal;
        }
        #endregion
        #region IDisposable members

        /// <summary>
        /// base.Dispose runs in a finally block, so base cleanup happens even if this class's
        /// release throws. The finalizer path (disposing false) releases only the native descriptor
        /// and the model id, and leaves the event list and the read counter alone.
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
                try
                {
                    this.ReleaseUnmanagedResources();
                }
                finally
                {
                    base.Dispose(false);
                }
            }
        }

        #endregion
    }
}
