/*
 * Reads and writes a binary file made of three length-prefixed text headers, table records and a
 * trailing 4-byte checksum, keeping one path and at most one open FileStream at a time. The read
 * and write helpers open that stream lazily: reads open it read-only, while writes open it with
 * FileMode.Create, so the first write on a fresh object, or the first after reading, truncates the
 * file. The device and file header lines are built and parsed at fixed character columns, so each
 * make method and its split method must keep the same layout. The checksum is an additive byte sum
 * that addChecksum appends after writing, and that IsChecksumValid and checkFileFormat verify by
 * summing everything except the last four bytes.
 */
using System;
using System.IO;
using System.Diagnostics.Contracts;
using System.Linq;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Text;


/// <summary>
/// One instance works on the path in m_szFileName. Most methods return 0 on success and a negative
/// code on failure rather than throwing. getFileAttrib reports success as 1, and readPascalString
/// reports it as the string length.
/// </summary>
public class CBinFile
{

    /// <summary>
    /// The parameterless constructor leaves the path empty, so the path helpers return empty
    /// strings until setFileName supplies one.
    /// </summary>
    public CBinFile() : this("") { }
    /// <summary>
    /// Default for three-digit header fields such as the base and address values and the appended
    /// text version.
    /// </summary>
    public const string sz_INIT_BASISDMI = "000";
    
    /// <summary>
    /// Path that every open, checksum and path method works on; the constructor replaces this
    /// initial value.
    /// </summary>
    private string m_szFileName = new string(new char[256]);
	/// <summary>
	/// The single stream shared by all read and write helpers; null when no file is open.
	/// </summary>
	FileStream m_binFileStream;
	/// <summary>
	/// Set only by openFileWrite and openFileAppend; readBytes and readTableHeader refuse to read
	/// while it is non-null.
	/// </summary>
	BinaryWriter m_binFileWrite;
    BinaryReader m_binFileRead;
	/// <summary>
	/// Result of the last CalculateCSum; reset to 0 at its start and appended by addChecksum.
	/// </summary>
	private uint m_uiCSum;
    /// <summary>
    /// Trailer value in machine byte order; filled, together with the two fields below, only when
    /// the sum excludes a trailer.
    /// </summary>
    private uint m_uiCSumRead;
    private uint m_uiCSumRead_littleEndnian;
    private uint m_uiCSumRead_bigEndnian;        // ParallelBytes 4Bytes Reihenfolge getauscht
   
    /// <summary>
    /// Selects whether CalculateCSum sums the whole file or treats its last 4 bytes as a stored
    /// checksum and leaves them out of the sum.
    /// </summary>
    private const int CSUMNOTCONTAINED = 1;
    private const int CSUMCONTAINED = 2;

    /// <summary>
    /// When true, renameFile deletes an existing target before moving.
    /// </summary>
    private bool m_bOverwriteFile;

    /// <summary>
    /// First header string read by ReadFileInformation.
    /// </summary>
    string m_szComment = new string(new char[256]);
    /// <summary>
    /// Filled by ReadFileInformation: the fields up to m_szDModStructRev come from the device
    /// comment, and those from m_szRev on come from the file comment.
    /// </summary>
    string m_szDatenRev;
    string m_szKlasse1;
    string m_szKlasse2;
    string m_szAdr;
    string m_szArchivUhrzeit;
    string m_szArchivDatum;
    string m_szGeraeteTyp;
    string m_szBasisDMI;
    string m_szHersteller;
    string m_szDModStructRev;
    string m_szRev;
    string m_szErstUhrzeit;
    string m_szErstDatum;
    string m_szExtRev;
    string m_szLand;
    

	public CBinFile(string szFileName) {
		m_szFileName = szFileName;
		m_binFileStream = null;
		m_binFileWrite = null;
        m_binFileRead = null;
		m_uiCSum = 0;
	}

	/// <summary>
	/// Closing goes through closeFile and leaves the path set, so the object can open the file
	/// again afterwards.
	/// </summary>
	public void Dispose() {
		closeFile();
	}
  

    public class CSumGenerationException : Exception
    {
        public CSumGenerationException() { }
        public CSumGenerationException(string message) : base(message) { }
        public CSumGenerationException(string message, Exception inner) : base(message, inner) { }
    }
    /// <summary>
    /// Appends the sum in the plain byte order of BitConverter.GetBytes.
    /// </summary>
    public int addChecksum()
    {
        return addChecksum(false);
    }
    /// <summary>
    /// Closes any open stream first, so the whole file is summed from disk, then appends the sum as
    /// 4 bytes. A second call appends another trailer whose sum includes the first one. Returns 0,
    /// or -1 if the file is empty or unreadable or if the append fails.
    /// </summary>
    public int addChecksum(bool bHighLow)
    {
        int result = 0;
        closeFile();
        result = CalculateCSum(m_szFileName);
        if (0 == result)
        {
            result = BinFileWriteCSum(m_szFileName, m_uiCSum, bHighLow);
        }
        return result;
    }
	private int CalculateCSum(string strFileSpec) {
	    return (CalculateCSum(strFileSpec, CSUMNOTCONTAINED));
	}

    /// <summary>
    /// Reads the whole file into memory and adds every byte into a 32-bit sum, stopping 4 bytes
    /// early when iCSumContained is CSUMCONTAINED. Returns 0 with the sum in m_uiCSum, or -1 when
    /// the file is empty, missing or unreadable.
    /// </summary>
    private int CalculateCSum(string strFileSpec, int iCSumContained) {
        uint iTmp = 0;
		int iRetVal = -1;

		m_uiCSum = 0;

        byte[] bytes;
        byte[] bytes4 = new byte[4];

        try
        {
            FileInfo fInfo = new FileInfo(strFileSpec);
            // An empty file gives -1, not a sum of 0.
            if (fInfo.Length <= 0) return iRetVal;
            FileStream fs = fInfo.OpenRead();
            bytes = new byte[fInfo.Length];
            fs.Read(bytes, 0, bytes.Length);
            fs.Close();
        }
        catch (Exception e)
        {
            return iRetVal;
        }

		try {
			iTmp = 0;
			// Below this value, adding any byte (at most 0xFF) cannot pass 0xFFFFFFFF, so the
			// plain addition is used.
			uint u4byteMax = 0xFFFFFF00;
			uint wrapped = 0;
			int nEnds = 0;

			if (iCSumContained == CSUMCONTAINED) {
				// The trailer is left out of the sum and decoded twice: once in machine byte
				// order, and once with its four bytes reversed, which on a little-endian machine
				// reads it big-endian.
				nEnds = bytes.Length - 4;
                m_uiCSumRead_littleEndnian = (uint)BitConverter.ToInt32(bytes, nEnds);
                m_uiCSumRead = m_uiCSumRead_littleEndnian;
                bytes4[0] = bytes[bytes.Length - 1];
                bytes4[1] = bytes[bytes.Length - 2];
                bytes4[2] = bytes[bytes.Length - 3];
                bytes4[3] = bytes[bytes.Length - 4];
                m_uiCSumRead_bigEndnian = (uint)BitConverter.ToInt32(bytes4, 0);

			}
			else {
				nEnds = bytes.Length;
			}

            for (int i = 0; (i < nEnds); i++) {
                if (iTmp > u4byteMax) { //Es wird ein Überlauf simuliert (wie im original Algo.)!
					// Here wrapped is the room left before uint.MaxValue. A byte that does not fit
					// sets the sum to the byte minus that room: with sum 0xFFFFFFFE, room 1 and
					// byte 5, the sum becomes 4.
					wrapped = (uint.MaxValue - iTmp);
					if (wrapped >= bytes[i])
                        iTmp += bytes[i];
                    else
                        iTmp = (uint)(bytes[i] - wrapped);
                }
                else
                    iTmp += bytes[i];
			}
			iRetVal = 0;
			m_uiCSum = (uint)iTmp;
		}

        catch (System.OverflowException e)
        {
           
            iRetVal = -1;
        }

		return iRetVal;
	}



	public int BinFileWriteCSum(string strBinFileSpec, uint uiCSum) {
        return (BinFileWriteCSum(strBinFileSpec, uiCSum, false));
    }
    /// <summary>
    /// With bHighLow false, the four bytes are written in the order BitConverter produces; with
    /// true, the two 16-bit halves are swapped. For 0x11223344 on a little-endian machine, that
    /// gives 44 33 22 11 or 22 11 44 33. The bytes are appended through a separate stream. Returns
    /// 0 or -1.
    /// </summary>
    public int BinFileWriteCSum(string strBinFileSpec, uint uiCSum, bool bHighLow)
    {
        int iRetVal = 0;
        byte[] bytes = new byte[4];
        byte[] uiCSumBytes = System.BitConverter.GetBytes(uiCSum);

        if (!bHighLow)
        {
            for (int i = 0; i < 4; i++)
            {
                bytes[i] = uiCSumBytes[i];
            }
        }
        else if (bHighLow)
        {
            bytes[0] = uiCSumBytes[2];
            bytes[1] = uiCSumBytes[3];
            bytes[2] = uiCSumBytes[0];
            bytes[3] = uiCSumBytes[1];
        }

        try
        {
            FileStream outputStream = new FileStream(strBinFileSpec, FileMode.Append);
            BinaryWriter binFileWrite = new BinaryWriter(outputStream);
            binFileWrite.Write(bytes, 0, bytes.Length);
            binFileWrite.Close();
            outputStream.Close();
        }
        catch (Exception e)
        {
            iRetVal = -1;
        }
        return iRetVal;
	}

	/// <summary>
	/// Sums all bytes but the last four and compares the result with that trailer. Returns 0 on a
	/// match, -2 on a mismatch, or the -1 from CalculateCSum when the file cannot be read.
	/// </summary>
	public int IsChecksumValid() {
		int iRetVal = -1;
	    iRetVal = CalculateCSum(m_szFileName, CSUMCONTAINED);
		if (0 != iRetVal) {
			return iRetVal;
		}
        // Either byte order matches, as does a checksum written with bHighLow (16-bit halves
        // swapped).
        if ((m_uiCSum == m_uiCSumRead_littleEndnian) || (m_uiCSum == m_uiCSumRead_bigEndnian)
            || (m_uiCSum == ((m_uiCSumRead_littleEndnian >> 16) | (m_uiCSumRead_littleEndnian << 16))))
        {
			// Example for a halves-swapped trailer: bytes 22 11 44 33 read as 0x33441122, and
			// swapping its halves gives 0x11223344, which equals the computed sum.
			iRetVal = 0;
		} else {
			iRetVal = -2;
		}
		return iRetVal;
	}

	/// <summary>
	/// The closed writer, reader and stream are set back to null. Later null checks (for
	/// example m_binFileWrite != null) therefore no longer see them after this call.
	/// </summary>
	public void closeFile() {
		if (m_binFileWrite != null) {
			m_binFileWrite.Close();
			m_binFileWrite = null;
		}
        if (m_binFileRead != null)
        {
            m_binFileRead.Close();
            m_binFileRead = null;
        }
        if (m_binFileStream != null)
        {
            m_binFileStream.Close();
            m_binFileStream = null;
        }
    }

	public bool fileExist() {
        return File.Exists(m_szFileName);
	}

    public int getFileError_ENTFAELLT()
    {
       return 0;
    }

	/// <summary>
	/// Both getters return the path exactly as stored, whether relative or absolute.
	/// </summary>
	public string getFileName() {
		return m_szFileName;
	}
	public string getFileSpec() {
        return m_szFileName;
    }

	/// <summary>
	/// Returns the file name with its extension, lowercased; for example "Dev.BIN" gives "dev.bin".
	/// Returns an empty string when no path is set.
	/// </summary>
	public string getFileNameExt() {
        String szFile = "";
        if(String.IsNullOrEmpty(m_szFileName)) {
			return(szFile);
		}
        FileInfo fileInfo = new FileInfo(m_szFileName);
        szFile = fileInfo.Name;
        szFile = szFile.ToLower();
        return szFile;
	}

	/// <summary>
	/// Resolves the path to an absolute one first, so a bare name yields the current directory. The
	/// result ends in a backslash and is lowercased.
	/// </summary>
	public string getFilePath() {
        String path = "";
        if (String.IsNullOrEmpty(m_szFileName))
        {
            return (path);
        }
        FileInfo fileInfoAbs = new FileInfo(new FileInfo(m_szFileName).FullName);
        path = fileInfoAbs.DirectoryName;
        if (!path.EndsWith(@"\"))
        {
            path = path + @"\";
        }
        path = path.ToLower();
        return path;
	}

	/// <summary>
	/// Removes the extension text from the name and lowercases it; for example "Dev.BIN" gives
	/// "dev".
	/// </summary>
	public string getFileNameOnly() {
        String fileName = "";
        if (String.IsNullOrEmpty(m_szFileName))
        {
            return (fileName);
        }
        FileInfo fileInfo = new FileInfo(m_szFileName); 
        fileName = fileInfo.Name;
        String ext =  fileInfo.Extension;
        fileName = fileName.Replace(ext, "");
        fileName = fileName.ToLower();
        return fileName;
    }

    /// <summary>
    /// Returns the extension with its leading dot, lowercased, such as ".bin".
    /// </summary>
    public string getFileExtension()
    {
        String extension = "";
        if (String.IsNullOrEmpty(m_szFileName))
        {
            return (extension);
        }
        FileInfo fileInfo = new FileInfo(m_szFileName);
        extension = fileInfo.Extension;
        extension = extension.ToLower();
        return extension;
    }

	/// <summary>
	/// Reads the position of the stream currently held, so an earlier read, write or open call must
	/// have opened it.
	/// </summary>
	public long getFilePos() {
        return (m_binFileStream.Position);
	}

    /// <summary>
    /// The length comes from the file on disk, so it includes a checksum trailer.
    /// </summary>
    public long getFileSize() {
        FileInfo fileInfo = new FileInfo(m_szFileName);
        return (fileInfo.Length);
	}

	/// <summary>
	/// Opens and closes the file once to confirm that it is readable, then reports its size in
	/// bytes and its last write time as "dd.MM.yyyy  HH:mm". Returns 1 on success. Returns -1 for
	/// an empty path or a file that cannot be opened, and leaves both outputs empty.
	/// </summary>
	public int getFileAttrib(out string cstrLastWriteTime, out string cstrFileSize) {
        cstrLastWriteTime = "";
        cstrFileSize = "";
        int iRetVal = -1;
        if (String.IsNullOrEmpty(m_szFileName))
        {
            return (iRetVal);
        }
        FileInfo fileInfo;
        try
        {
            fileInfo = new FileInfo(m_szFileName);
            fileInfo.OpenRead().Close();
        }
        catch (Exception e)
        {
            return (iRetVal);
        }

        cstrFileSize = string.Format("{0:d}",fileInfo.Length);
        cstrLastWriteTime = string.Format("{0:dd.MM.yyyy  HH:mm}",fileInfo.LastWriteTime);
        iRetVal = 1;
		return iRetVal;
	}

	/// <summary>
	/// Only replaces the path; a stream already open on the old path stays open until the next open
	/// or closeFile.
	/// </summary>
	public void setFileName(string strFileName) {
        m_szFileName = strFileName;
    }

	/// <summary>
	/// Moves the read position by offset relative to the current position, not from the start, and
	/// opens the file for reading when no stream is held. Returns -1 while a writer is open. Any
	/// failure closes the file, so the next read starts again at offset 0.
	/// </summary>
	public int setFilePos(long offset) {
		int iRetVal = -1;
		if (m_binFileWrite != null) {
			return iRetVal;
		}
		if (m_binFileStream == null) {
			iRetVal = openFileRead();
		}
		// If m_binFileStream is still null because openFileRead failed above, the open is retried
		// and its failure returned.
		if (m_binFileStream == null || !m_binFileStream.CanRead) {
			iRetVal = openFileRead();
		}
		else {
			iRetVal = 0;
		}
		if (iRetVal != 0) {
			closeFile();
			return iRetVal;
		}
        try
        {
            m_binFileStream.Seek(offset, SeekOrigin.Current);
            iRetVal = 0;
        }
        catch (Exception e)
        {
            closeFile();
            iRetVal = -1;
        }
		return iRetVal;
	}


	/// <summary>
	/// Seeks back to the start. A failed open or seek closes the file and is not reported to the
	/// caller.
	/// </summary>
	public void rewind() {
        int iRetVal = -1;
		if (m_binFileStream == null) {
			iRetVal = openFileRead();
		}
		if (iRetVal != 0) {
			closeFile();
			return ;
		}
        try
        {
            m_binFileStream.Seek(0, SeekOrigin.Begin);
        }
        catch (Exception e)
        {
            closeFile();
        }
	}

	/// <summary>
	/// Closes whatever was open, then opens the path read-only. Only the stream is created, and
	/// reads go directly through m_binFileStream. Returns 0 or -1.
	/// </summary>
	public int openFileRead() {
		closeFile();
		int iRetVal = 0;
		try {
			m_binFileStream = new System.IO.FileStream(m_szFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read);

		    iRetVal = 0;
		}
		catch (Exception e) {
		    iRetVal = -1;
		}
		return iRetVal;
	}

	/// <summary>
	/// FileMode.Create creates the file or truncates an existing one, so all earlier content is
	/// lost. The BinaryWriter marks the stream as being in write mode for the other methods'
	/// checks.
	/// </summary>
	public int openFileWrite() {
		closeFile();
		int iRetVal = 0;
		try {
            m_binFileStream = new System.IO.FileStream(m_szFileName, FileMode.Create, FileAccess.Write);

            m_binFileWrite = new BinaryWriter(m_binFileStream);
		    iRetVal = 0;
		}
		catch (Exception e) {
		    iRetVal = -1;
		}
		return iRetVal;
	}

    /// <summary>
    /// Like openFileWrite, but it keeps the existing content and starts writing at the end of the
    /// file.
    /// </summary>
    public int openFileAppend()
    {
        closeFile();
        int iRetVal = 0;
        try
        {
            m_binFileStream = new FileStream(m_szFileName, FileMode.Append);

            m_binFileWrite = new BinaryWriter(m_binFileStream);
            iRetVal = 0;
        }
        catch (Exception e)
        {
            iRetVal = -1;
        }
        return iRetVal;
    }



    public bool bOverwriteFile
    {
        get {
            return m_bOverwriteFile;
        }
        set
        {
            m_bOverwriteFile = value;
        }
    }

    /// <summary>
    /// Moves the file to strNewFileName. Returns an empty string on success, or the exception
    /// message on failure; an empty path also returns an empty string. m_szFileName keeps the old
    /// path afterwards.
    /// </summary>
    public string renameFile(string strNewFileName) {
		string strRetVal = "";
		if (string.IsNullOrEmpty(m_szFileName)) {
			return "";
		}
        try
        {
            //ersten das Ziel löschen wen erlaubt, sonst exception
            if (bOverwriteFile)
            {
                if (File.Exists(strNewFileName))
                {
                    File.Delete(strNewFileName);
                }
            }

            FileInfo fileInfo = new FileInfo(m_szFileName);
            fileInfo.MoveTo(strNewFileName);
        }
        catch (Exception e)
        {
            strRetVal = e.Message.ToString();
        }
		return strRetVal;
	}


    /// <summary>
    /// Writes three 2-byte fields in this order: table ID, record count and record size. Each field
    /// is the first two bytes of the value's marshalled form. Stops at the first failing write and
    /// returns its code.
    /// </summary>
    public int writeTableHeader(object pDataID, object pNrOfRecs, object pRecSize)
    {
        int iRetVal = 0;
        iRetVal = writeBytes(pDataID, 2);
        if (iRetVal == 0)
        {
            iRetVal = writeBytes(pNrOfRecs, 2);
        }
        if (iRetVal == 0)
        {
            iRetVal = writeBytes(pRecSize, 2);
        }
        return iRetVal;
    }

    /// <summary>
    /// Same layout from int values. On a little-endian machine each field holds the low 16 bits in
    /// little-endian order, so 300 is written as 2C 01.
    /// </summary>
    public int writeTableHeader(int iDataID, int iNrOfRecs, int iRecSize)
    {
        int iRetVal = 0;
        int cTabID = iDataID;
        int wNrRecs = iNrOfRecs;
        int wRecLen = iRecSize;

        iRetVal = writeBytes(cTabID, 2);
        if (iRetVal == 0)
        {
            iRetVal = writeBytes(wNrRecs, 2);
        }
        if (iRetVal == 0)
        {
            iRetVal = writeBytes(wRecLen, 2);
        }

        return iRetVal;
    }

    /// <summary>
    /// Header variant with a one-byte table ID, which readTableHeader expects when getTabIDsize
    /// returns 1 (revisions 5 and below). IDs above 255 are rejected with -1 before anything is
    /// written.
    /// </summary>
    public int writeTableHeaderRev2(int iDataID, int iNrOfRecs, int iRecSize)
    {
        int iRetVal = 0;
        if (iDataID > 255) return (-1);
        int cTabID = iDataID;
        int wNrRecs = iNrOfRecs;
        int wRecLen = iRecSize;

        iRetVal = writeBytes(cTabID, 1);
        if (iRetVal == 0)
        {
            iRetVal = writeBytes(wNrRecs, 2);
        }
        if (iRetVal == 0)
        {
            iRetVal = writeBytes(wRecLen, 2);
        }

        return iRetVal;
    }

    /// <summary>
    /// Reads a header written by writeTableHeader or writeTableHeaderRev2 from the current
    /// position, using a 1- or 2-byte ID depending on the revision in strFileRev. Nothing is read
    /// and all three outputs stay 0 when the revision is empty or not numeric, a writer is open, or
    /// no readable stream is held.
    /// </summary>
    public void readTableHeader(string strFileRev, out int iDataID, out int iNrRecs, out int iRecLen)
    {
        iDataID = 0;
        iNrRecs = 0;
        iRecLen = 0;

        if (String.IsNullOrEmpty(strFileRev)) return;
        if (m_binFileWrite != null) return;
        if (m_binFileStream == null) return;
        if (!m_binFileStream.CanRead) return;

        int iTabIDsize = getTabIDsize(strFileRev);
        if (iTabIDsize != 1 && iTabIDsize != 2) return;

        // Four bytes, so BitConverter.ToInt32 can decode a 1- or 2-byte field from the low bytes.
        // For example, 2C 01 00 00 gives 300 on a little-endian machine.
        byte[] bytes = new byte[4];


        m_binFileStream.Read(bytes, 0, iTabIDsize);
        iDataID = BitConverter.ToInt32(bytes, 0);

        // Cleared before each reuse, so any bytes a short read leaves unfilled are zero rather
        // than left over from the previous field.
        for (int i = 0; i < bytes.Length; i++)  bytes[i] = 0;
        m_binFileStream.Read(bytes, 0, 2);
        iNrRecs = BitConverter.ToInt32(bytes, 0);

        for (int i = 0; i < bytes.Length; i++) bytes[i] = 0;        
        m_binFileStream.Read(bytes, 0, 2);
        iRecLen = BitConverter.ToInt32(bytes, 0);
    }


    /// <summary>
    /// Reads up to anz bytes at the current position into BBuffer, opening the file for reading if
    /// needed. Returns -1 while a writer is open, and closes the file if opening fails.
    /// </summary>
    public int readBytes(byte[] BBuffer, int anz)
    {
        int iRetVal = -1;

        if (m_binFileWrite != null) return iRetVal;
        
        if (m_binFileStream == null)
        {
            iRetVal = openFileRead();
        }

        if (m_binFileStream == null || !m_binFileStream.CanRead)
        {
            iRetVal = openFileRead();
        }
        else
        {
            iRetVal = 0;
        }

        if (iRetVal != 0)
        {
            closeFile();
            return iRetVal;
        }

        try
        {
            m_binFileStream.Read(BBuffer, 0, anz);
            iRetVal = 0;
        }
        catch (Exception e)
        {
            iRetVal = -1;
        }
        return iRetVal;
    }

    /// <summary>
    /// Follows the same reading path, but CopyFromByteArray copies the bytes into ptr. ptr must
    /// therefore be an object with a sequential or explicit layout whose fields PtrToStructure can
    /// fill in place. An anz larger than its marshalled size makes the copy throw, and -1 is
    /// returned.
    /// </summary>
    public int readBytes(object ptr, int anz)
    {
        int iRetVal = -1;

        if (m_binFileWrite != null) return iRetVal;

        if (m_binFileStream == null)
        {
            iRetVal = openFileRead();
        }

        if (m_binFileStream == null || !m_binFileStream.CanRead)
        {
            iRetVal = openFileRead();
        }
        else
        {
            iRetVal = 0;
        }

        if (iRetVal != 0)
        {
            closeFile();
            return iRetVal;
        }

        try
        {
            var bytes = new byte[anz];
            m_binFileStream.Read(bytes, 0, anz);
            CopyFromByteArray(bytes, ptr);
            iRetVal = 0;
        }
        catch (Exception e)
        {
            iRetVal = -1;
        }
        return iRetVal;
    }

    /// <summary>
    /// Marshals Source to its unmanaged layout and returns all of it.
    /// </summary>
    public static byte[] CopyToByteArray(object Source)
    {
        int len = Marshal.SizeOf(Source);
        return CopyToByteArray(Source, len);
    }

    /// <summary>
    /// Returns the first len bytes of Source's unmanaged layout. The buffer is sized to the larger
    /// of len and the marshalled size, so StructureToPtr always has room for the whole object. For
    /// a boxed int with len 2, this gives its low 16 bits on a little-endian machine.
    /// </summary>
    public static byte[] CopyToByteArray(object Source, int len)
    {
        byte[] bytes = new byte[len];
        IntPtr ptr = Marshal.AllocHGlobal(Math.Max(len, Marshal.SizeOf(Source)));
        Marshal.StructureToPtr(Source, ptr, true);
        Marshal.Copy(ptr, bytes, 0, len);
        Marshal.FreeHGlobal(ptr);
        return bytes;
    }

    /// <summary>
    /// Fills Destination in place from Source's bytes; a source longer than Destination's
    /// marshalled size throws.
    /// </summary>
    public static void CopyFromByteArray(byte[] Source, object Destination)
    {
        int len = Marshal.SizeOf(Destination);

        if (Source.Length > len)
            throw new Exception("CopyFromByteArray: SizeOf(Source) != SizeOf(Destination)");

        IntPtr ptr = Marshal.AllocHGlobal(Source.Length);
        Marshal.Copy(Source, 0, ptr, Source.Length);
        Marshal.PtrToStructure(ptr, Destination);
        Marshal.FreeHGlobal(ptr);
    }

    /// <summary>
    /// Builds a new T from bytes whose count must exactly equal T's marshalled size, otherwise it
    /// throws.
    /// </summary>
    private static T CopyFromByteArray<T>(byte[] Source)
    {
        int len = Marshal.SizeOf(typeof(T));
        if (len != Source.Length)
            throw new Exception("CopyFromByteArray: SizeOf(Source) != SizeOf(T)");

        IntPtr ptr = Marshal.AllocHGlobal(len);
        Marshal.Copy(Source, 0, ptr, len);
        T Destination = (T)Marshal.PtrToStructure(ptr, typeof(T));
        Marshal.FreeHGlobal(ptr);
        return Destination;
    }


    /// <summary>
    /// ASCIIEncoding turns characters above 127 into '?' bytes.
    /// </summary>
    public byte[] StringToByteArray(string str)
    {
        return (new ASCIIEncoding()).GetBytes(str);
    }
    /// <summary>
    /// Decodes the bytes as ASCII first, where non-ASCII bytes come out as '?'. If the result
    /// contains the marker text checked below, the bytes are decoded again with the encoding named
    /// "437".
    /// </summary>
    public String ByteArrayToString(byte[] arr)
    {
        String Stringggg =  (new ASCIIEncoding()).GetString(arr);
        if (Stringggg.Contains("Bin?res"))
        {
            Stringggg = System.Text.Encoding.GetEncoding("437").GetString(arr, 0, arr.Length);
        }

        return Stringggg;
    }

    /// <summary>
    /// Writes the first anz bytes of ptr's marshalled form at the current position. With no stream,
    /// or one that is not writable, it calls openFileWrite, which truncates the file, so the first
    /// write after reading discards the file's content. Returns 0, or -1 when opening or writing
    /// fails.
    /// </summary>
    public int writeBytes(object ptr, int anz)
    {
        int iRetVal = -1;
        if (m_binFileStream == null)
        {
            iRetVal = openFileWrite();
        }
        if (m_binFileStream == null || !m_binFileStream.CanWrite)
        {
            iRetVal = openFileWrite();
        }
        else
        {
            iRetVal = 0;
        }
        if (iRetVal != 0)
        {
            closeFile();
            return iRetVal;
        }

        if (m_binFileWrite == null)
        {
            closeFile();
            return iRetVal;
        }

        try
        {
            byte[] newByteArr = new byte[anz];
            newByteArr = CopyToByteArray(ptr, anz);

            m_binFileStream.Write(newByteArr, 0, anz);
            iRetVal = 0;
        }
        catch (Exception e)
        {
            iRetVal = -1;
        }
        return iRetVal;
    }
    /// <summary>
    /// Uses the same opening rules as writeBytes and writes the first anz bytes of BBuffer
    /// unchanged.
    /// </summary>
    public int writeByteArr(byte[] BBuffer, int anz)
    {
        int iRetVal = -1;
        if (m_binFileStream == null)
        {
            iRetVal = openFileWrite();
        }
        if (m_binFileStream == null || !m_binFileStream.CanWrite)
        {
            iRetVal = openFileWrite();
        }
        else
        {
            iRetVal = 0;
        }
        if (iRetVal != 0)
        {
            closeFile();
            return iRetVal;
        }

        if (m_binFileWrite == null)
        {
            closeFile();
            return iRetVal;
        }

        try
        {
            m_binFileStream.Write(BBuffer, 0, anz);
            iRetVal = 0;
        }
        catch (Exception e)
        {
            iRetVal = -1;
        }
        return iRetVal;
    }

    /// <summary>
    /// Reads the three length-prefixed header strings in file order: user, device and file comment.
    /// An empty string counts as success. The first negative result stops the sequence, and strings
    /// read before it stay in their outputs. Returns 0 or that negative code.
    /// </summary>
    public int readFileComment(out string szUserComment, out string szDeviceComment, out string szFileComment)
    {
        int iRetVal = 0;
        string str = "";
        szUserComment = str;
        szDeviceComment = str;
        szFileComment = str;
        iRetVal = readPascalString(out str);
        if (iRetVal >= 0)
        {
            szUserComment = str;
            iRetVal = readPascalString(out str);
        }
        if (iRetVal >= 0)
        {
            szDeviceComment = str;
            iRetVal = readPascalString(out str);
        }
        if (iRetVal >= 0)
        {
            szFileComment = str;
            iRetVal = 0;
        }
        return iRetVal;
    }

    /// <summary>
    /// Writes the three header strings in the order readFileComment expects. On a fresh object the
    /// first write creates or truncates the file, so these become the first bytes of the file.
    /// </summary>
    public int writeFileComment(string szUserComment, string szDeviceComment, string szFileComment)
    {
        int iRetVal = 0;
        iRetVal = writePascalString(szUserComment);
        if (iRetVal >= 0)
        {
            iRetVal = writePascalString(szDeviceComment);
        }
        if (iRetVal >= 0)
        {
            iRetVal = writePascalString(szFileComment);
        }
        if (iRetVal >= 0)
        {
            iRetVal = 0;
        }
        return iRetVal;
    }

    /// <summary>
    /// Reads a one-byte length followed by that many bytes. Returns the decoded length (0 for an
    /// empty string) or a negative value. At end of file ReadByte returns -1, and -1 is
    /// returned.
    /// </summary>
    public int readPascalString(out string szString)
    {
        szString = "";
        int iRetVal = -1;
        if (m_binFileStream == null)
        {
            iRetVal = openFileRead();
        }
        if (m_binFileStream == null || !m_binFileStream.CanRead)
        {
            iRetVal = openFileRead();
        }
        else
        {
            iRetVal = 0;
        }
        if (iRetVal != 0)
        {
            closeFile();
            return iRetVal;
        }

        if (m_binFileWrite != null)
        {
            closeFile();
            return iRetVal;
        }

        // ReadByte yields a length from 0 to 255, so one header string holds at most 255 bytes.
        int bite = m_binFileStream.ReadByte();
        if (bite < 0) return -1;
        byte[] bytes = new byte[bite];

        m_binFileStream.Read(bytes, 0, bite);
        // Returns the decoded string's length; callers treat 0 or more as success.
        szString = ByteArrayToString(bytes);

        return szString.Length;
    }
    /// <summary>
    /// Writes one length byte followed by the ASCII bytes of the string. Opens the file for
    /// writing, truncating it, when no writable stream is held. Returns the length written or -1.
    /// </summary>
    public int writePascalString(string szString)
    {
        int iRetVal = -1;
        if (m_binFileStream == null)
        {
            iRetVal = openFileWrite();
        }
        if (m_binFileStream == null || !m_binFileStream.CanWrite)
        {
            iRetVal = openFileWrite();
        }
        else
        {
            iRetVal = 0;
        }

        if (iRetVal != 0)
        {
            closeFile();
            return iRetVal;
        }

        try
        {
            // The length is cast to a byte, so it wraps at 256: a 300-character string writes
            // length 44 followed by its first 44 bytes.
            byte LL = (byte)szString.Length;
            m_binFileStream.WriteByte(LL);

            byte[] bytes = new byte[LL];
            bytes = StringToByteArray(szString);
            m_binFileStream.Write(bytes, 0, LL);

            iRetVal = LL;
        }
        catch (Exception e)
        {
            iRetVal = -1;
        }

        return iRetVal;
    }
    /// <summary>
    /// TrimEnd(null) removes all trailing white-space characters.
    /// </summary>
    public void trimRight(ref string szString)
    {
        szString = szString.TrimEnd(null);
    }
    public void trimRight(ref string szString, char cWhiteSpace)
    {
        char[] charsToTrim = { cWhiteSpace };
        szString = szString.TrimEnd(charsToTrim);
    }
    public void trimLeft(ref string szString)
    {
        szString = szString.TrimStart(null);
    }
    public void trimLeft(ref string szString, char cWhiteSpace)
    {
        char[] charsToTrim = { cWhiteSpace };
        szString = szString.TrimStart(charsToTrim);
    }

    /// <summary>
    /// Formats the current time as hh:mm:ss on a 12-hour clock with no AM/PM marker, so 15:07:09
    /// gives "03:07:09".
    /// </summary>
    public void getSystemTime(ref string szTime)
    {
        DateTime now = DateTime.Now;
        szTime = string.Format("{0:hh:mm:ss}", now); 
    }
    /// <summary>
    /// Formats the date as two-digit day, month and year separated by dots.
    /// </summary>
    public void getSystemDate(ref string szDate)
    {
        DateTime now = DateTime.Now;
        szDate = string.Format("{0:dd.MM.yy}",now);
    }

    public string getSystemTime()
    {
        string szSystemTime = new string(new char[256]);
        getSystemTime(ref szSystemTime);
        return szSystemTime;
    }

    public string getSystemDate()
    {
        string szSystemDate = new string(new char[256]);
        getSystemDate(ref szSystemDate);
        return szSystemDate;
    }

    /// <summary>
    /// Opens the file, reads the three header strings and takes the szLand field from the file
    /// comment (columns 39 to 43). The user and device comment variables are reused as outputs of
    /// splitFileComment, so their read values are overwritten. Convert.ToInt16 parses the field, so
    /// "049" gives 49 and an empty or non-numeric field throws. A read failure returns its negative
    /// code and leaves wDMLanguage unchanged.
    /// </summary>
    public int getDMLanguage(ref UInt16 wDMLanguage)
    {
        int iRetVal = 0;

        string szFileComment = "";
        string szUserComment = "", szDeviceComment = "", szFileRev = "";
        string szExtRev = "", szLand = "";
        iRetVal = openFileRead();
        if (iRetVal < 0)
        {
            return iRetVal;
        }

        iRetVal = readPascalString(out szUserComment);
        if (iRetVal < 0) return iRetVal;

        iRetVal = readPascalString(out szDeviceComment);
        if (iRetVal < 0) return iRetVal;

        iRetVal = readPascalString(out szFileComment);
        if (iRetVal < 0) return iRetVal;
 
        splitFileComment(szFileComment, ref szFileRev, ref szUserComment, ref szDeviceComment, ref szExtRev, ref szLand);
        closeFile();

        wDMLanguage = (UInt16)Convert.ToInt16(szLand);
        if (iRetVal > 0) iRetVal = 0;
        return iRetVal;
    }

    /// <summary>
    /// Runs the same read-and-split sequence as the overload above and returns 0 or the first
    /// negative read result.
    /// </summary>
    public int getDMLanguage(String cstrDMLanguage)
    {
        int iRetVal = 0;
        string szFileComment = "";
        string szUserComment = "", szDeviceComment = "", szFileRev = "";
        string szExtRev = "", szLand = "";

        iRetVal = openFileRead();
        if (iRetVal < 0)
        {
            return iRetVal;
        }
        
        iRetVal = readPascalString(out szUserComment);
        if (iRetVal < 0) return iRetVal;

        iRetVal = readPascalString(out szDeviceComment);
        if (iRetVal < 0) return iRetVal;

        iRetVal = readPascalString(out szFileComment);
        if (iRetVal < 0) return iRetVal;

        splitFileComment(szFileComment, ref szFileRev, ref szUserComment, ref szDeviceComment, ref szExtRev, ref szLand);
        closeFile();
        cstrDMLanguage = szLand;
        if (iRetVal > 0) iRetVal = 0;
        return iRetVal;
    }




    /// <summary>
    /// Serves callers that do not need the part after the dot in the data revision.
    /// </summary>
    public void splitDeviceComment(string szZeile, ref string szDatenRev, ref string szKlasse1, ref string szKlasse2, ref string szAdr, ref string szArchivUhrzeit, ref string szArchivDatum, ref string szGeraeteTyp, ref string szBasisDMI, ref string szHersteller, ref string szDModStructRev)
    {
        string szDatenRevPlusdotPlus7bb = "";
        splitDeviceComment(szZeile, ref szDatenRev, ref szKlasse1, ref szKlasse2, ref szAdr, ref szArchivUhrzeit, ref szArchivDatum, ref szGeraeteTyp, ref szBasisDMI, ref szHersteller, ref szDModStructRev, ref szDatenRevPlusdotPlus7bb);
	}

    /// <summary>
    /// Parses a device comment line produced by makeDeviceComment by fixed column positions. Every
    /// output is cleared first, and each field is read only when the line reaches that field's last
    /// column. For example, a 50-character line fills the fields up to szAdr and leaves the archive
    /// time and all later fields empty.
    /// </summary>
    public void splitDeviceComment(string szZeile, ref string szDatenRev, ref string szKlasse1, ref string szKlasse2, ref string szAdr, ref string szArchivUhrzeit, ref string szArchivDatum, ref string szGeraeteTyp, ref string szBasisDMI, ref string szHersteller, ref string szDModStructRev, ref string szDatenRev7bb)
    {
        szDatenRev = "";
        szKlasse1 = "";
        szKlasse2 = "";
        szAdr = "";
        szArchivUhrzeit = "";
        szArchivDatum = "";
        szGeraeteTyp = "";
        szBasisDMI = "";
        szHersteller = "";
        szDModStructRev = "";
        szDatenRev7bb = "";
        string cszLine = "";
        if (szZeile.Length >= 18)
        {
            // Columns 12 to 17 hold the data revision, optionally with a dot part. "012.05" splits
            // into "012" and "05", while a value with two or more dots leaves both outputs empty.
            cszLine = szZeile.Substring(12, 6);
            string[] words = cszLine.Split('.');
            szDatenRev = "";
            szDatenRev7bb = "";
            switch (words.Length)
            {
                case 1:
                    szDatenRev = words[0];
                    break;
                case 2:
                    szDatenRev = words[0];
                    szDatenRev7bb = words[1];
                    break;
            }
            szDatenRev = szDatenRev.Trim();
            szDatenRev7bb = szDatenRev7bb.Trim();

        }
        // Each start column matches a placeholder in the makeDeviceComment format string, so
        // moving a field in one method needs the same change in the other.
        if (szZeile.Length >= 34)
        {
            cszLine = szZeile.Substring(30, 4);
            szKlasse1 = cszLine.Trim();
        }
        if (szZeile.Length >= 39)
        {
            cszLine = szZeile.Substring(35, 4);
            szKlasse2 = cszLine.Trim();
        }
        if (szZeile.Length >= 50)
        {
            cszLine = szZeile.Substring(47, 3);
            szAdr = cszLine.Trim();
        }
        if (szZeile.Length >= 68)
        {
            cszLine = szZeile.Substring(60, 8);
            szArchivUhrzeit = cszLine.TrimEnd();
        }
        if (szZeile.Length >= 78)
        {
            cszLine = szZeile.Substring(70, 10);
            szArchivDatum = cszLine.TrimEnd();
        }
        if (szZeile.Length >= 86)
        {
            cszLine = szZeile.Substring(80, 6);
            szGeraeteTyp = cszLine.TrimEnd();
        }
        if (szZeile.Length >= 90)
        {
            cszLine = szZeile.Substring(87, 3);
            szBasisDMI = cszLine.Trim();
        }

        // szHersteller is trimmed on both sides, while the time, date and device type fields keep
        // their leading spaces.
        if (szZeile.Length >= 99)
        {
            cszLine = szZeile.Substring(91, 8);
            szHersteller = cszLine.TrimEnd();
            szHersteller = szHersteller.TrimStart();
        }
        // Columns 100 to 102 exist only when makeDeviceComment appended szDModRev after a space at
        // column 99.
        if (szZeile.Length >= 103)
        {
            cszLine = szZeile.Substring(100, 3);
            szDModStructRev = cszLine.Trim();
        }	
	}

    /// <summary>
    /// Serves callers that do not need the file type and text version fields.
    /// </summary>
    public void splitFileComment(string szZeile, ref string szRev, ref string szErstUhrzeit, ref string szErstDatum, ref string szExtRev, ref string szLand)
    {
        string strFileType = "", strTextVersDMod = "";
        splitFileComment(szZeile, ref szRev, ref szErstUhrzeit, ref szErstDatum, ref szExtRev, ref szLand, ref strFileType, ref strTextVersDMod);
    }
    /// <summary>
    /// Parses a file comment produced by makeFileComment by fixed columns: revision 5 to 8, time 11
    /// to 18, date 21 to 30, extended revision 32 to 35, szLand 39 to 43, file type 45 to 46 and
    /// text version 48 to 50. Outputs are cleared first, and a field stays empty when the line ends
    /// before its last column.
    /// </summary>
    public void splitFileComment(string szZeile, ref string szRev, ref string szErstUhrzeit, ref string szErstDatum, ref string szExtRev, ref string szLand, ref string strFileType, ref string strTextVersDMod)
    {
        szRev = "";
        szErstUhrzeit = "";
        szErstDatum = "";
        szExtRev = "";
        szLand = "";
        strFileType = "";
        strTextVersDMod = "";

        string cszLine;
        if (szZeile.Length >= 9)
        {
            cszLine = szZeile.Substring(5, 4);
            szRev = cszLine.TrimEnd();
            szRev = szRev.TrimStart();
        }
        if (szZeile.Length >= 19)
        {
            cszLine = szZeile.Substring(11, 8);
            szErstUhrzeit = cszLine.TrimEnd();
        }
        if (szZeile.Length >= 31)
        {
            cszLine = szZeile.Substring(21, 10);
            szErstDatum = cszLine.TrimEnd();
        }
        if (szZeile.Length >= 36)
        {
            cszLine = szZeile.Substring(32, 4);
            szExtRev = cszLine.TrimEnd();
        }
        if (szZeile.Length >= 44)
        {
            cszLine = szZeile.Substring(39, 5);
            szLand = cszLine.TrimEnd();
            szLand = szLand.TrimStart();
        }

        if (szZeile.Length >= 47)
        {
            cszLine = szZeile.Substring(45, 2);
            strFileType = cszLine.TrimEnd();
        }

        if (szZeile.Length >= 51)
        {
            cszLine = szZeile.Substring(48, 3);
            strTextVersDMod = cszLine.TrimEnd();
        }
    }

    /// <summary>
    /// Leaves the dot part of the data revision empty.
    /// </summary>
    public void makeDeviceComment(string szDatenRev, string szKlasse1, string szKlasse2, string szAdr, string szArchivUhrzeit, string szArchivDatum, string szGeraeteTyp, string szBasisDMI, string szHersteller, string szDModRev, ref string szZeile)
    {
        string szDatenRev7bb = "";
        makeDeviceComment(szDatenRev, szKlasse1, szKlasse2, szAdr, szArchivUhrzeit, szArchivDatum, szGeraeteTyp, szBasisDMI, szHersteller, szDModRev, ref szZeile, szDatenRev7bb);
    }
	/// <summary>
	/// Builds a fixed-width device comment line. Empty arguments take defaults ("000", "0000", the
	/// current time and date, a blank device type, a default szHersteller). Non-empty ones are cut
	/// to the field width and then padded, with zeros for the numeric fields. The column layout
	/// must match splitDeviceComment.
	/// </summary>
	public void makeDeviceComment(string szDatenRev, string szKlasse1, string szKlasse2, string szAdr, string szArchivUhrzeit, string szArchivDatum, 
                                    string szGeraeteTyp, string szBasisDMI, string szHersteller, string szDModRev, ref string szZeile, string szDatenRev7bb) {
        string fmt3D = sz_INIT_BASISDMI; // default 000
        string klasse1 = "0000";
        string klasse2 = "0000";
        string adr3D = sz_INIT_BASISDMI;
        DateTime dt = DateTime.Now;
        string uhrzeit  = string.Format("{0:hh:mm:ss}", dt);
        string datum = string.Format("{0:dd.MM:yyyy}", dt);
        string geraettyp  = "      ";
        string basis3D = sz_INIT_BASISDMI;
        string hersteller = "Px30----";

        if (!String.IsNullOrEmpty(szDatenRev))
        {
            fmt3D = getFirstChars(szDatenRev, 3);
        }
        // With a dot part, "012" and "5" become "012.05", which fills the six columns exactly;
        // without one, the three characters are right-aligned as "   012".
        if (!String.IsNullOrEmpty(szDatenRev7bb))
        {
            string lit = getFirstChars(szDatenRev7bb, 2);
            lit = lit.PadLeft(2, '0');
            fmt3D = fmt3D + "." + lit;
        }
        fmt3D = fmt3D.PadLeft(6, ' ');

        if (!String.IsNullOrEmpty(szKlasse1))
        {
            klasse1 = getFirstChars(szKlasse1, 4);
            klasse1 = klasse1.PadLeft(4, '0');
        }

        if (!String.IsNullOrEmpty(szKlasse2))
        {
            klasse2 = getFirstChars(szKlasse2, 4);
            klasse2 = klasse2.PadLeft(4, '0');
        }

        if (!String.IsNullOrEmpty(szAdr))
        {
            adr3D = getFirstChars(szAdr, 3);
            adr3D = adr3D.PadLeft(3, '0');
        }

        // The time keeps its given characters and is right-aligned in eight columns, while the
        // date is left-aligned in ten.
        if (!String.IsNullOrEmpty(szArchivUhrzeit))
        {
            uhrzeit = getFirstChars(szArchivUhrzeit, 8);
            uhrzeit = uhrzeit.PadLeft(8,' ');
        }

        if (!String.IsNullOrEmpty(szArchivDatum))
        {
            datum = getFirstChars(szArchivDatum, 10);
            datum = datum.PadRight(10, ' ');
        }

        if (!String.IsNullOrEmpty(szGeraeteTyp))
        {
            geraettyp = getFirstChars(szGeraeteTyp, 6);
            geraettyp = geraettyp.PadRight(6, ' ');
        }

        if (!String.IsNullOrEmpty(szBasisDMI))
        {
            basis3D = getFirstChars(szBasisDMI, 3);
            basis3D = basis3D.PadLeft(3, '0');
        }

        if (!String.IsNullOrEmpty(szHersteller))
        {
             hersteller = getFirstChars(szHersteller, 8);
             hersteller = hersteller.PadRight(8, ' ');
        }

        // Column positions: revision 12-17, szKlasse1 30-33, szKlasse2 35-38, szAdr 47-49, time
        // 60-67, date 70-79, device type 80-85, szBasisDMI 87-89 and szHersteller 91-98.
        szZeile = String.Format("Daten-Rev:  {0,6}  Klasse:   {1,4} {2,4}  Adr.: {3,3}  Archiv: {4,-8}  {5,-10}{6,6} {7,3} {8,8}",
            fmt3D, klasse1, klasse2, adr3D, uhrzeit, datum, geraettyp, basis3D, hersteller);

        // szDModRev is parsed as an integer and written as three digits after one space, so "7"
        // becomes "007"; a non-numeric value writes "000".
        if (!String.IsNullOrEmpty(szDModRev))
        {
            String dmodrev = "";
            try
            {
                int cDModRev = Convert.ToInt32(szDModRev);
                dmodrev = string.Format("{0:D3}", cDModRev);
            }
            catch (System.Exception Excep)
            {
                dmodrev = sz_INIT_BASISDMI;
            }
  
            szZeile = szZeile + " ";
            szZeile = szZeile + dmodrev;
        }
	}
    private String getFirstChars(String s, int iCount)
    {
        if (s.Length < iCount)
        {
            return s;
        }
        else
        {
            return s.Substring(0, iCount);
        }
    }
    /// <summary>
    /// Passes an empty archive time, date and szHersteller, so the full overload fills in the
    /// current time and date and the default value; szSchutzRev becomes the data revision.
    /// </summary>
    public void makeDeviceComment(string szSchutzRev, string szKlasse1, string szKlasse2, string szAdr, string szGeraeteTyp, string szBasisDMI, string szDModRev, ref string szZeile)
    {
        makeDeviceComment(szSchutzRev, szKlasse1, szKlasse2, szAdr, szGeraeteTyp, szBasisDMI, szDModRev, ref szZeile, null);
    }
    public void makeDeviceComment(string szSchutzRev, string szKlasse1, string szKlasse2, string szAdr, string szGeraeteTyp, string szBasisDMI, string szDModRev, ref string szZeile, string szDatenRev7bb)
    {
        makeDeviceComment(szSchutzRev, szKlasse1, szKlasse2, szAdr, "", "", szGeraeteTyp, szBasisDMI, "", szDModRev, ref szZeile, szDatenRev7bb);
	}

	/// <summary>
	/// Passes a blank two-character file type, which is non-empty, so the line still includes the
	/// two-column type field. No text version is appended, because the type is not "dm".
	/// </summary>
	public void makeFileComment(string szRev, string szErstellUhrzeit, string szErstellDatum, string szExtRev, string szLand, ref string szZeile) {
        makeFileComment(szRev, szErstellUhrzeit, szErstellDatum, szExtRev, szLand, "  ", sz_INIT_BASISDMI, ref szZeile);
    }
    /// <summary>
    /// Builds a fixed-width file comment line that matches splitFileComment's columns. Empty
    /// arguments take defaults: revision "0000", the current time on a 24-hour clock and the
    /// current date, extended revision "0000" and szLand "049". The file-type column is written
    /// only for a non-empty szFileType, and the three-column text version is appended only when
    /// that type is exactly "dm".
    /// </summary>
    public void makeFileComment(string szRev, string szErstellUhrzeit, string szErstellDatum, string szExtRev, string szLand, string szFileType, string strTextVersDMod, ref string szZeile)
    {
        string pszRev = "0000";
        DateTime dt = DateTime.Now;
        string pszErstUhrzeit = string.Format("{0:HH:mm:ss}", dt);
        string pszErstDatum = string.Format("{0:dd.MM.yyyy}", dt);
        string pszExtRev = "0000";
        string pszLand = "049";
        string strFileTypeFormated = "  ";
        szZeile = "";

        if (!String.IsNullOrEmpty(szRev))
        {
            pszRev = getFirstChars(szRev, 4);
            pszRev = pszRev.PadLeft(4, '0');
        }
        if (!String.IsNullOrEmpty(szErstellUhrzeit))
        {
            pszErstUhrzeit = getFirstChars(szErstellUhrzeit, 8);
            pszErstUhrzeit = pszErstUhrzeit.PadLeft(8, ' ');
        }
        if (!String.IsNullOrEmpty(szErstellDatum))
        {
            pszErstDatum = getFirstChars(szErstellDatum, 10);
            pszErstDatum = pszErstDatum.PadRight(10, ' ');
        }
        if (!String.IsNullOrEmpty(szExtRev))
        {
            pszExtRev = getFirstChars(szExtRev, 4);
            pszExtRev = pszExtRev.PadLeft(4, '0');
        }
        if (!String.IsNullOrEmpty(szLand))
        {
            pszLand = getFirstChars(szLand, 3);
            pszLand = pszLand.PadLeft(3, '0');
            // szLand is zero-padded to three digits and then right-aligned in five columns, so
            // "49" becomes "  049".
            pszLand = pszLand.PadLeft(5, ' ');
        }
        if (!String.IsNullOrEmpty(szFileType))
        {
            strFileTypeFormated = getFirstChars(szFileType, 2);
            strFileTypeFormated = strFileTypeFormated.PadLeft(2, ' ');
        }
        if (!String.IsNullOrEmpty(strTextVersDMod))
        {
            // A string argument is right-aligned in three columns, so "5" becomes "  5".
            strTextVersDMod = string.Format("{0,3:D}", strTextVersDMod);
            
        }
        else //init default
        {
            strTextVersDMod = sz_INIT_BASISDMI;
        }

        if (!String.IsNullOrEmpty(szFileType))
        {
            szZeile = string.Format("Rev. {0,4}  {1,8}  {2,10} {3,4}   {4,5} {5,2}",
                pszRev, pszErstUhrzeit, pszErstDatum, pszExtRev, pszLand, strFileTypeFormated);
        }
        else
        {
            szZeile = string.Format("Rev. {0,4}  {1,8}  {2,10} {3,4}   {4,5}",
                pszRev, pszErstUhrzeit, pszErstDatum, pszExtRev, pszLand);
        }
        if(!String.IsNullOrEmpty(szFileType) && szFileType == "dm")
        {
            szZeile = szZeile + " ";
            szZeile = szZeile + strTextVersDMod;
        }
    }



    /// <summary>
    /// Short form that uses the current time and date, extended revision "0000" from "0", and
    /// szLand "049".
    /// </summary>
    public void makeFileComment(string szRev, ref string szZeile)
    {
        makeFileComment(szRev, "", "", "0", "049", ref szZeile);
	}


    /// <summary>
    /// Sets the path and validates the file with checkFileFormat (revision and checksum). It then
    /// reopens the file and reads the three header strings into the member fields: the first as-is,
    /// the second split as the device comment and the third as the file comment. The stream stays
    /// open afterwards, positioned after the headers. Returns 0, -1 if the file cannot be opened,
    /// or checkFileFormat's negative code.
    /// </summary>
    public int ReadFileInformation(string szFileName)
    {
        string szTABT7 = new string(new char[256]);
        int iRetVal = 0;

        setFileName(szFileName);
        iRetVal = checkFileFormat();
        if (iRetVal != 0)
        {
            return iRetVal;
        }
        if (openFileRead() != 0)
        {
            return -1;;
        }

        readPascalString(out m_szComment);
        readPascalString(out szTABT7);
        splitDeviceComment(szTABT7, ref m_szDatenRev, ref m_szKlasse1, ref m_szKlasse2, ref m_szAdr, ref m_szArchivUhrzeit, ref m_szArchivDatum, ref m_szGeraeteTyp, ref m_szBasisDMI, ref m_szHersteller, ref m_szDModStructRev);
        readPascalString(out szTABT7);
        splitFileComment(szTABT7, ref m_szRev, ref m_szErstUhrzeit, ref m_szErstDatum, ref m_szExtRev, ref m_szLand);

        return iRetVal;
    }

    /// <summary>
    /// Returns -1 if the file is missing or cannot be opened, -6 if the revision in the file
    /// comment is below 10, -2 if the checksum does not match, and 0 otherwise. The file is closed
    /// before the checksum check, which reads the file on its own.
    /// </summary>
    public int checkFileFormat()
    {
        
        if (!fileExist())
        {
            return -1;
        }
            
        if (openFileRead() != 0)
        {
            return -1;
    
        }

        string str = new string(new char[256]);
        string str2 = new string(new char[256]);
        // Only the third string, the file comment, is kept; the first two reads just move past the
        // user and device comments.
        readPascalString(out str);
        readPascalString(out str);
        readPascalString(out str);
        closeFile();

        string szUhrzeit = "";
        string szDatum = "";
        string szExtRev = "";
        string szLand = "";
        splitFileComment(str, ref str2, ref szUhrzeit, ref szDatum, ref szExtRev, ref szLand);
        // "0012" passes and "0009" returns -6; a revision that is not a number makes
        // Convert.ToInt32 throw.
        if (Convert.ToInt32(str2) < 10)
        {
            return -6;
        }
        
        if (IsChecksumValid() != 0)
        {
            return -2;
        }

        return 0;
    }

    /// <summary>
    /// Table IDs take one byte for revisions 5 and below and two bytes above. A value that is not
    /// an integer after trimming gives -1; " 4 " gives 1 and "12" gives 2.
    /// </summary>
    public int getTabIDsize(string strDModRev)
    {
        strDModRev = strDModRev.Trim();
        int iRev = 0;
        if(false == int.TryParse(strDModRev, out iRev))
        {
            return -1;
        }

        if (iRev <= 5)
            return 1;
        return 2;
        
    }

    /**
    *	Copy a file without the last 4 bytes
    *	@param _inFilePath Path to input file.
    *	@param _outFilePath Path to output file.
    *	@return 0 On success.
    *		   -1 Couldn't open input file.
    *		   -2 Couldn't create buffer.
    *		   -3 unable to open output file.
    */
    public int copyFileWithoutCSum(string _inFilePath, string _outFilePath)
    {
        // The 4 trailing bytes are left out by reducing the count to copy, so a file shorter than
        // 4 bytes yields an empty output file.
        FileInfo file = new FileInfo(_inFilePath);
        Stream inputFile;
        long fileLength = file.Length;
        fileLength -= 4;    // 4 Byte CSum ausschließen
        try
        {
            inputFile = System.IO.File.Open(_inFilePath, System.IO.FileMode.Open);
        }
        catch (Exception e)
        {
            return -1;
        }
        byte[] buffer;
        try
        {
            buffer = new byte[8192];
        }
        catch (Exception e)
        {
            return -2;
        }
        int ret_val = 0;

        try
        {
            // Create truncates an existing output file before writing.
            using (Stream output = System.IO.File.Create(_outFilePath))
            {
                // Copies in chunks of at most 8192 bytes: a 20000-byte file copies 19996 bytes as
                // 8192, 8192 and 3612. A Read that returns 0 ends the loop early.
                for (int length = 1; fileLength > 0 && length > 0; fileLength -= length)
                {
                    length = inputFile.Read(buffer, 0, (int)Math.Min(fileLength, buffer.Length));
                    output.Write(buffer, 0, length);
                }
                output.Close();
                output.Dispose();
            }
        }
        catch (Exception e)
        {
            ret_val = -3;
        }
        inputFile.Close();
        inputFile.Dispose();
        
        return ret_val;
    }
}
