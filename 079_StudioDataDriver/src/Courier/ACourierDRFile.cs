/*
 * Disturbance-record file backed by the native Courier file bridge. Download and Read fill the
 * bridge's record list, from the device or from a file, and then FillDisturbances copies that list
 * into Collection. Write saves the bridge's list, and WriteSingleDR saves one record, selected by
 * Idx, in the COMTRADE format chosen through FileFormatAsText. The progress and cancel fields are
 * pinned and passed by pointer for the length of each bridge call. Upload returns -1.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using System.Diagnostics;
using Studio.Data.Driver.File;

namespace Studio.Data.Driver.Courier
{
    public unsafe class ACourierDRFile : AFileDR
    {
        public ACourierDRFile()
        {
            bool InitSucceeded = false;
            
            try {
				// Setting FileFormatAsText to "" selects the default COMTRADE 1999 format through
				// the setter below.
				this.FileName = "";
				this.FilePath = "";
                this.FileFormatAsText = "";
                InitSucceeded = true;
            } finally {
                if (!InitSucceeded) base.Dispose(true);
            }
        }

        public void SetGlobalOnline(char* pName, char* pValue)
        {
            ACourierFileDll.CFWSetGlobalOnline(pName, pValue);
        }

        #region AFileDR implementation

        public override void ReleaseDescriptor() 
        {
            // no implementation
        }

        /// <summary>
        /// Reads the list of disturbance records of the device.
        /// </summary>
        public override int Download()
        {
            int iResult;
            fixed (int* pProgress = &m_iProgress)
            fixed (int* pCancel = &m_iCancel)
            {
                iResult = ACourierFileDll.CFWDownloadDisturbances(pProgress, pCancel);
            }
            if (iResult != 0)
            {
                return -1;
            }
            FillDisturbances();
            return 0;
        }

        /// <summary>
        /// Loads the list of disturbance records from the file.
        /// </summary>
        public override int Read()
        {
            int iResult;
            // Pinning the string gives the bridge a null-terminated UTF-16 path for the length of
            // the call.
            fixed (char* pFileName = FullFileName)
            fixed (int* pProgress = &m_iProgress)
            fixed (int* pCancel = &m_iCancel)
            {
                iResult = ACourierFileDll.CFWLoadDisturbances(pFileName, pProgress, pCancel);
            }
            if (iResult != 0)
            {
                return -1;
            }
            FillDisturbances();
            return 0;
        }

        /// <summary>
        /// Saves the list of disturbance records to the file.
        /// </summary>
        public override int Write()
        {
            fixed (char* pFileName = FullFileName)
            fixed (int* pProgress = &m_iProgress)
            fixed (int* pCancel = &m_iCancel)
            {
                // Any nonzero bridge result maps to -1; Collection is neither read nor changed.
                return ACourierFileDll.CFWSaveDisturbances(pFileName, pProgress, pCancel) == 0 ? 0 : -1;
            }
        }

        /// <summary>
        /// Writes one disturbance record as COMTRADE files in the file's format; bExtract reads
        /// it from the device first.
        /// </summary>
        public override int WriteSingleDR(IDisturbance pDR, bool bExtract)
        {
            // A record of another type returns -1 before any bridge call; after a call,
            // m_ErrorCode keeps the bridge's own code.
            ACourierDR pCourierDR = pDR as ACourierDR;
            if (null == pCourierDR)
            {
                return -1;
            }
            fixed (char* pFileName = FullFileName)
            fixed (int* pProgress = &m_iProgress)
            fixed (int* pCancel = &m_iCancel)
            {
                m_ErrorCode = ACourierFileDll.CFWSaveOneDisturbance(pCourierDR.Idx, (int)m_ComTradeFormat, pFileName, pProgress, pCancel, bExtract ? 1 : 0);
            }
            return m_ErrorCode == 0 ? 0 : -1;
        }

        /// <summary>
        /// Replaces the collection with the records the bridge holds, in its order.
        /// </summary>
        private void FillDisturbances()
        {
            // The bridge steps a cursor with CFWGetDisturbanceNext. The loop stops early on a
            // negative result.
            Collection.Clear();
            int count = ACourierFileDll.CFWGetDisturbancesCount();
            for (int i = 0; i < count; i++)
            {
                if (ACourierFileDll.CFWGetDisturbanceNext() < 0)
                {
                    break;
                }
                // A negative length is clamped to 0, and one extra char is kept for the
                // terminator; a length of 19 allocates 20 chars.
                int length = Math.Max(ACourierFileDll.CFWGetDisturbanceStrLen(0), 0);
                char* pTimeStamp = (char*)ACourierDll.CourierMemAlloc((uint)sizeof(char) * ((uint)length + 1));
                // The leading terminator makes the title empty if the bridge writes nothing into
                // the buffer.
                pTimeStamp[0] = '\0';
                int id, isCompressed;
                if (ACourierFileDll.CFWGetDisturbance(&id, pTimeStamp, &isCompressed) == 0)
                {
                    ACourierDR pDR = new ACourierDR();
                    // Idx is the loop position, so a record skipped after a failed read does not
                    // shift the positions of the records after it.
                    pDR.Idx = i;
                    pDR.ID = id;
                    pDR.Title = new string(pTimeStamp);
                    pDR.IsCompressed = isCompressed != 0;
                    Collection.Add(pDR);
                }
                // The buffer is freed on every pass, whether or not the record was read.
                ACourierDll.CourierMemFree(pTimeStamp);
            }
        }

        public override int Upload() 
        {
			// no possibility to upload from courier
			return -1;
        }

        public override string FileFormatAsText
        {
			set
			{
				if(null != value)
				{
					// Exact matches: "2001" selects 2001 and "1991" selects 1991. Any other text,
					// "" included, selects 1999. A null value leaves the format unchanged.
					int cmpVal	= value.CompareTo("1999");
					if(0 == cmpVal)
					{
						this.m_ComTradeFormat = ComTradeFormat.Format_1999;
						return;
					}

					cmpVal	= value.CompareTo("2001");
					if(0 == cmpVal)
					{
						this.m_ComTradeFormat = ComTradeFormat.Format_2001;
						return;
					}

					cmpVal	= value.CompareTo("1991");
					if(0 == cmpVal)
					{
						this.m_ComTradeFormat = ComTradeFormat.Format_1991;
					}
					else
					{
						Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDRFile::FileFormatAsText::set(): " 
							+ "incorrect file format. Changed to default (" + ComTradeFormat.Format_1999 + ").");

						this.m_ComTradeFormat = ComTradeFormat.Format_1999;
					}
				}
			}
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IsOpened()
        {
            // Always false; the bridge keeps no file open between calls.
            return false;
        }

        #endregion

        #region IDisposable Members

		[HandleProcessCorruptedStateExceptions]
		protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool bDisposing)
		{
			if (bDisposing)
			{
				try {
				} finally {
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
