/*
 * Prepares and guards file transfers to a device over an SFTP client. start() signals a transfer
 * by uploading a local "transfer.lock" file to the device's transfer folder, stamping its times
 * and storing that time, and finish() removes the remote lock and clears the time, so the two
 * calls bracket a transfer and isStarted reports whether the bracket is open.
 * createApplicationHeader() builds a local "application.hdr" in the working directory: three
 * Pascal-string headers, a fixed header record, and a data record with the application file's size
 * and byte-sum checksum, followed by a checksum of the header file itself. The two private structs
 * are turned into raw bytes by pinning them and copying their memory.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using SBSimpleSftp;
using SBSftpCommon;

namespace SyvaLin.GeneralUtilities
{
    public class CFileTransmission
    {
        // private struct
        private struct TApplFileDataHdr
        {
            /// <summary>
            /// Three UInt16 fields give a 6-byte marshalled size, written in the machine's byte
            /// order.
            /// </summary>
            public UInt16 uiID;
            public UInt16 uiNrOfRecs;
            public UInt16 uiRecSize;

            public byte[] ToBytes()
            {
                byte[] arr = new byte[Marshal.SizeOf(typeof(TApplFileDataHdr))];
                // Alloc boxes a copy of this struct and pins it, so the address stays fixed while
                // Marshal.Copy reads it; Free in finally releases the pin even if the copy throws.
                GCHandle h = GCHandle.Alloc(this, GCHandleType.Pinned);
                try {
                  Marshal.Copy(h.AddrOfPinnedObject(), arr, 0, arr.Length);
                  return arr;
                }
                finally {
                  h.Free();
                }
            }
        }


        // private struct
        private struct TRecApplFileData
        {
            /// <summary>
            /// Two UInt32 fields give an 8-byte marshalled size: file length, then checksum.
            /// </summary>
            public UInt32 FileSize;
            public UInt32 CSum;

            public byte[] ToBytes()
            {
                byte[] arr = new byte[Marshal.SizeOf(typeof(TRecApplFileData))];
                GCHandle h = GCHandle.Alloc(this, GCHandleType.Pinned);
                try {
                  Marshal.Copy(h.AddrOfPinnedObject(), arr, 0, arr.Length);
                  return arr;
                }
                finally {
                  h.Free();
                }
            }
        }

        private SBSimpleSftp.TElSimpleSFTPClient m_SftpClient;
        private CP30BinaryFiles m_P30BinFile;
        /// <summary>
        /// m_strFTime holds the formatted lock time from start(); an empty string means no transfer
        /// is open.
        /// </summary>
        private String m_strFTime,
                       m_strFTTempWorkingDir,
                       m_strApplHeaderFileSpec = "";
        ///<param name="objClient"> assume connected</param>
        ///<param name="strTempWorkingDir"> area where .lck file is created, previously connected or access is already checked</param>
        public CFileTransmission(object objClient, String strTempWorkingDir)
        {
            // The cast throws InvalidCastException if objClient is not a TElSimpleSFTPClient;
            // start() and finish() need this constructor, because the other one leaves the client
            // null.
            m_SftpClient = (SBSimpleSftp.TElSimpleSFTPClient)objClient;
            m_strFTime = "";
            m_strFTTempWorkingDir = strTempWorkingDir;
        }
        public CFileTransmission(String strTempWorkingDir)
        {
            m_SftpClient = null;
            m_strFTime = "";
            m_strFTTempWorkingDir = strTempWorkingDir;
        }

        public void init()
        {
            clearTime();
        }
        public Boolean isStarted
        {
            get
            {
                // Set only by start() after the lock upload and attribute update succeed; cleared
                // by init(), finish() and the start of start().
                return m_strFTime != "";
            }
        }
        public int start()
        {
            clearTime();
            String strFile = m_strFTTempWorkingDir; //
            SBSftpCommon.TElSftpFileAttributes FTAttr;
            //
            if (!strFile.EndsWith("\\")) { strFile += "\\"; }
            strFile += "transfer.lock";
            // 
            try
            {
                // The lock file's content is its own name; the length is taken from the string,
                // which matches the byte count because the text is single-byte ASCII.
                int iSizeLockfile = "transfer.lock".Length;
                Byte[] buffer = System.Text.Encoding.GetEncoding(1252).GetBytes("transfer.lock");
                System.IO.FileStream aFStream = System.IO.File.Create(strFile);
                aFStream.Write(buffer, 0, iSizeLockfile);
                aFStream.Flush();
                aFStream.Close();
                // Waits one second after closing the local file and before uploading it.
                System.Threading.Thread.Sleep(1000);
            }
            catch
            {
                // A local create or write failure returns -1 before anything is uploaded.
                return -1;
            }

            try
            {
                m_SftpClient.UploadFile(strFile, "/rfsdata/sftp/filetransfer/transfer.lock", SBUtils.TSBFileTransferMode.ftmBinary);
            }
            catch (SBSftpCommon.EElSFTPError err)
            {
                // Upload failures also return -1; the local lock file is left in place in that
                // case, since the delete below is reached only on success.
                int i = err.ErrorCode;
                return -1;
            }
            System.IO.File.Delete(strFile);

            // 
            FTAttr = new SBSftpCommon.TElSftpFileAttributes();
            // All four times are set to the same current UTC instant, and that same value is
            // stored as the start time.
            FTAttr.CTime = System.DateTime.Now.ToUniversalTime();
            FTAttr.MTime = FTAttr.CTime;
            FTAttr.ATime = FTAttr.CTime;
            FTAttr.CATime = FTAttr.CTime;
            FTAttr.IncludedAttributes = 8640;
            m_SftpClient.SetAttributes("/rfsdata/sftp/filetransfer/transfer.lock", FTAttr);
            storeTime(FTAttr.CTime);
            return 0;
        }
        public void finish()
        {
            // Without a stored start time nothing is removed, so calling finish() twice or without
            // start() is harmless.
            if (!isStarted) return;
            m_SftpClient.RemoveFile("/rfsdata/sftp/filetransfer/transfer.lock");
            clearTime();
        }


        public int createApplicationHeader(String strApplFileSpec, String strDeviceIDFileSpec)
        {
            int iResult = -1;
            //
            if (String.IsNullOrEmpty(strApplFileSpec)) { return -21; }
            // Argument checks return distinct codes: -21/-22 for empty application/device-ID
            // paths, -23/-24 when either file does not exist.
            if (String.IsNullOrEmpty(strDeviceIDFileSpec)) { return -22; }
            if (!System.IO.File.Exists(strApplFileSpec)) { return -23; }
            if (!System.IO.File.Exists(strDeviceIDFileSpec)) { return -24; }
            // 
            TRecApplFileData TRAppl;
            TRAppl.FileSize = 0;
            TRAppl.CSum = 0;

            System.IO.FileInfo aFileInfo = new System.IO.FileInfo(strApplFileSpec);
            // The length is cast to UInt32, so only the low 32 bits of a larger file size are
            // kept.
            TRAppl.FileSize = (UInt32)aFileInfo.Length;
            UInt32 uiCSum = 0;
            // A read failure in the checksum ends creation with -1 before the header file is
            // touched.
            if (CalculateCSum(strApplFileSpec, out uiCSum) < 0) return iResult;
            TRAppl.CSum = uiCSum;
            //
            TApplFileDataHdr TAppl;
            const UInt16 iId = 11001;
            const UInt16 iNrOfRecsInFile = 2;
            const UInt16 iSizeOfRec = 4;
            TAppl.uiID = iId;
            TAppl.uiNrOfRecs = iNrOfRecsInFile;
            TAppl.uiRecSize = iSizeOfRec;


            m_P30BinFile = new CP30BinaryFiles();
            // The device header is built from the device-ID file, the file header without
            // arguments; both are written after the "application_header" text.
            String strDevHeader = m_P30BinFile.createBinFileHeaderDevDataBasic(strDeviceIDFileSpec);
            String strFileHeader = m_P30BinFile.createBinFileHeaderFileDataBasic();
            // 
            String strHeader3 = "application_header";
            // 
            String temp = m_strFTTempWorkingDir;
            if (!temp.EndsWith("\\")) { temp += "\\"; }
            // The header always goes to "application.hdr" in the working directory, and this path
            // is kept for getHeaderFileSpec() and deleteApplicationHeaderFile().
            m_strApplHeaderFileSpec = temp + "application.hdr";
            //
            iResult = m_P30BinFile.createFile(m_strApplHeaderFileSpec);
            // Each step returns the first nonzero code, so a partly written header file can remain
            // on failure.
            if (iResult != 0) { return iResult; }
            //
            iResult = BinFileWriteHeader(m_strApplHeaderFileSpec, strHeader3, strDevHeader, strFileHeader);
            if (iResult != 0) { return iResult; }
            //
            Byte[] bufferAppl = TAppl.ToBytes();
            Byte[] bufferData = TRAppl.ToBytes();
            // The 6-byte header record and the 8-byte data record are passed together in that
            // order.
            iResult = m_P30BinFile.BinFileWriteData(m_strApplHeaderFileSpec, bufferAppl, bufferData);
            if (iResult != 0) { return iResult; }
            //
            UInt32 uiCSumFile = CalculateBinFileCSum(m_strApplHeaderFileSpec);
            iResult = m_P30BinFile.BinFileWriteCSum(m_strApplHeaderFileSpec, uiCSumFile);

            return iResult;
        }
        public String getHeaderFileSpec()
        {
            return m_strApplHeaderFileSpec;
        }

        /// <summary>
        /// Works for any object Marshal.SizeOf accepts; a value type is boxed before pinning, so
        /// the bytes come from that boxed copy.
        /// </summary>
        public Byte[] ToBytes(System.Object _struct)
        {
            // struct -> Byte[]
            Byte[] arr = new Byte[Marshal.SizeOf(_struct)];
            GCHandle h = GCHandle.Alloc(_struct, GCHandleType.Pinned);
            try
            {
                Marshal.Copy(h.AddrOfPinnedObject(), arr, 0, arr.Length);
                return arr;
            }
            finally
            {
                h.Free();
            }
        }

       
        public String getApplicationHeaderFileSpec()
        {
            String strFileSpec="";
            if (String.IsNullOrEmpty(m_strApplHeaderFileSpec)) { strFileSpec = ""; }
            else { strFileSpec = m_strApplHeaderFileSpec; }
            return strFileSpec;
        }
        public int deleteApplicationHeaderFile()
        {
            int iResult = -1;
            // With no header path recorded, -1 is returned without touching the disk; a failed
            // delete returns -1023 and keeps the path.
            if (String.IsNullOrEmpty(m_strApplHeaderFileSpec)) { return iResult; }
            try
            {
                System.IO.File.Delete(m_strApplHeaderFileSpec);
                iResult = 0;
                m_strApplHeaderFileSpec = "";
            }
            catch (System.Exception)
            {
                iResult = -1023;
            }
            return iResult;
        }

        private int BinFileWriteHeader(String strBinFileSpec, String strHeader1, String strHeader2, String strHeader3)
        {
            // The three strings are written in argument order, and writing stops at the first
            // nonzero result.
            int iResult = m_P30BinFile.WriteBinFilePascalString(strBinFileSpec, strHeader1);
            if (iResult == 0) { iResult = m_P30BinFile.WriteBinFilePascalString(strBinFileSpec, strHeader2); }
            if (iResult == 0) { iResult = m_P30BinFile.WriteBinFilePascalString(strBinFileSpec, strHeader3); }
            return iResult;
        }

        private Byte[] StringToByteArray(String str)
        {
            System.Text.ASCIIEncoding enc = new System.Text.ASCIIEncoding();
            return enc.GetBytes(str);
        }
        private String ByteArrayToString(Byte[] arr)
        {
            System.Text.ASCIIEncoding enc = new System.Text.ASCIIEncoding();
            return enc.GetString(arr);
        }
        private UInt32 CalculateBinFileCSum(String strFileSpec)
        {
            UInt32 iCSum = 0;
            // The return code is ignored, so a file that cannot be read gives a checksum of 0.
            CalculateCSum(strFileSpec, out iCSum);
            return iCSum;
        }

        private int CalculateCSum(String strFileSpec, out UInt32 uiCSum)
        {
            uiCSum = 0;
            int iResult = -1; // calculation failed
            Byte[] individualByteValues;
            try
            {
                // get file content into memory
                System.IO.FileInfo aFileInfo = new System.IO.FileInfo(strFileSpec);
                // The whole file is read into one buffer sized to its length.
                System.IO.FileStream readStream = aFileInfo.OpenRead();
                individualByteValues = new Byte[aFileInfo.Length];
                readStream.Read(individualByteValues, 0, individualByteValues.Length);
                readStream.Close();
            }
            catch (System.Exception)
            {
                return iResult;
            }
            //
            try
            {
                uiCSum = 0;
                // Below this threshold a byte (at most 255) can be added without passing
                // 0xffffffff, so the plain branch is used.
                UInt32 iBigestPossibleValue = 0xffffff00; // 0xffffffff means overflow, then greater numbers can be added, nevertheless insurance is needed for safety ... *
                UInt32 iDifference = 0;
                for (int i = 0; i < individualByteValues.Length; i++)
                {
                    if (uiCSum > iBigestPossibleValue)
                    {
                        // iDifference is the headroom left before 0xffffffff; if the byte fits it
                        // is added, otherwise the sum restarts at the byte minus that headroom,
                        // e.g. sum 0xfffffffe and byte 5 gives headroom 1 and a new sum of 4.
                        iDifference = 0xffffffff - uiCSum;
                        if (iDifference >= individualByteValues[i])
                        {
                            uiCSum = uiCSum + (UInt32)individualByteValues[i];
                        }
                        else
                        {
                            uiCSum = (UInt32)individualByteValues[i] - iDifference; //  *
                        }
                    }
                    else
                    {
                        uiCSum = uiCSum + (UInt32)individualByteValues[i];
                    }
                }
                // Reaching here means every byte was summed; 0 tells the caller the checksum in
                // uiCSum is usable.
                iResult = 0;
            }
            catch (System.OverflowException err)
            {
                String strErr = err.Message;
                iResult = -1;
            }
            return iResult;
        }

        private void storeTime(System.DateTime FTime)
        {
            m_strFTime = TimeToString(FTime);
        }
        private void clearTime()
        {
            m_strFTime = "";
        }
        private Boolean isSameTime(System.DateTime FTime)
        {
            return m_strFTime.CompareTo(TimeToString(FTime))==0;
        }
        private String TimeToString(System.DateTime FTime)
        {
            // Only date parts are formatted, so two times on the same day produce the same string.
            return FTime.ToLongDateString() + "-" + FTime.ToShortDateString();
        }


    };
}
