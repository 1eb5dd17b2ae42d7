/*---------------------------------------------------------------------------*
 *	CIDLib::Studio::Data::Driver::Courier                                    *
 *---------------------------------------------------------------------------*
 *	ACourierMTEFile.cpp.cs                                                   *
 *	This file provides the implementation for class ACourierMTEFile.         *
 *---------------------------------------------------------------------------*/


using System;
using System.IO;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;

using Studio.Globalization;

using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Driver.Courier;


namespace Studio.Data.Driver.Courier
{
/// <summary>
/// Wraps a file held by the native MTE bridge, identified by an integer id that ACourierMTEDll
/// hands out. Read or Create obtains the id, the string and header members work on it while it is
/// non-negative, and ReleaseDescriptor gives it back and resets it to the sentinel. Every native
/// call gets its path or text as an unmanaged ANSI copy, which is freed right after the call.
/// </summary>
public class ACourierMTEFile : AFileTyped
{
	/// <summary>
	/// The sentinel for "no native file"; any negative id counts as closed in IsOpened.
	/// </summary>
	public static int IdxInitValue = -1;

	/// <summary>
	/// Return codes for Read, Write, Create and Download; Upload can also return the bridge's own
	/// nonzero code, which may lie outside this set.
	/// </summary>
	public enum Error : int
	{
		OK = 0,
		OperationFailed = 1,
		InvalidParams = 2,
		LibraryNotInitialized = 3,
		OperationNotSupported = 4,
	}

	/// <summary>
	/// The native file id: -1 until Read or Create succeeds, and reset to -1 by ReleaseDescriptor.
	/// </summary>
	private int m_lFileId;
	/// <summary>
	/// The block passed to CourierMTESendToDevice by Upload; it is set through BlockId and is 0
	/// until assigned.
	/// </summary>
	private int m_nBlockId;

/*---------------------------------------------------------------------------*
 *   C O N S T R U C T O R S                                                 *
 *---------------------------------------------------------------------------*/

	public ACourierMTEFile()
	: base()
	{
		bool _ = false;
		try
		{
			m_lFileId = IdxInitValue;
			_ = true;
		}
		finally
		{
			if (false == _)
			{
				Dispose(true);
			}
		}
	}





/*---------------------------------------------------------------------------*
 *   M E T H O D S                                                           *
 *---------------------------------------------------------------------------*/

	private void OnBegin()
	{
	}





/*---------------------------------------------------------------------------*
 *   H A N D L E R   M E T H O D S                                           *
 *---------------------------------------------------------------------------*/

	public override unsafe int Read()
	{
		// Checked on the DriverManager singleton before any native call; when the bridge is not
		// ready, this returns LibraryNotInitialized (3) without touching the file id.
		if (false == DriverManager.GetInstance().MTEBridgeInitialized)
		{
			Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::Read(): " + "CourierMTEBridge library is not initialized.");
			Debug.Unindent();
			DateTime T = System.DateTime.Now;
			Debug.Write(T.ToLongTimeString());
			Debug.WriteLine(" " + "Studio::Data::Driver::Courier::ACourierMTEFile::Read" + "() end.");
			Debug.Flush();
			return ((int)Error.LibraryNotInitialized);
		}
		string pFilePath = Path.Combine(FilePath, FileName);
		Debug.Assert(!String.IsNullOrEmpty(pFilePath));
		Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::Read(): " + pFilePath);
		sbyte* pcFileNameN;
		if (String.IsNullOrEmpty(pFilePath))
		{
			pcFileNameN = null;
		}
		else
		{
			// This allocates an unmanaged ANSI copy of the path; the catch below swallows bridge
			// exceptions, so the single FreeNativeString after the try runs on every path.
			pcFileNameN = ToNativeString(pFilePath);
		}
		try
		{
			// If the bridge throws, m_lFileId keeps its earlier value, so the IsOpened check
			// decides success from whatever id is current.
			m_lFileId = ACourierMTEDll.CourierMTELoadFile(pcFileNameN);
		}
		catch (Exception pExcp)
		{
			Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::Read(): " + pExcp.Message);
		}
		FreeNativeString(pcFileNameN);
		// A negative id left by the load is reported as OperationFailed, and the id is logged.
		if (IsOpened() == false)
		{
			int _ = FileId;
			Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::Read(): " + "CourierMTELoadFile() failed [" + _.ToString() + "].");
			return ((int)Error.OperationFailed);
		}
		// After a successful load, Type, Model and Language are cleared rather than read from the
		// file, so Create cannot reuse them until they are set again.
		Type = String.Empty;
		Model = String.Empty;
		Language = String.Empty;
		Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::Read(): " + "Operation success.");
		return ((int)Error.OK);
	}





	public override unsafe int Write()
	{
		if (false == DriverManager.GetInstance().MTEBridgeInitialized)
		{
			Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::Write(): " + "CourierMTEBridge library is not initialized.");
			Debug.Unindent();
			DateTime T = System.DateTime.Now;
			Debug.Write(T.ToLongTimeString());
			Debug.WriteLine(" " + "Studio::Data::Driver::Courier::ACourierMTEFile::Write" + "() end.");
			Debug.Flush();
			return ((int)Error.LibraryNotInitialized);
		}
		string pFilePath = Path.Combine(FilePath, FileName);
		Debug.Assert(!String.IsNullOrEmpty(pFilePath));
		Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::Write(): " + pFilePath);
		// The result starts at -1, so an exception thrown by CourierMTEStoreData is reported as
		// OperationFailed.
		int _ = -1;
		sbyte* pcFileNameN;
		if (String.IsNullOrEmpty(pFilePath))
		{
			pcFileNameN = null;
		}
		else
		{
			pcFileNameN = ToNativeString(pFilePath);
		}
		try
		{
			// Stores the data held under FileId to the path; only a result of 0 counts as success.
			_ = ACourierMTEDll.CourierMTEStoreData(FileId, pcFileNameN);
		}
		catch (Exception pExcp)
		{
			Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::Write(): " + pExcp.Message);
		}
		FreeNativeString(pcFileNameN);
		if (0 != _)
		{
			int _1 = _;
			Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::Write(): " + "CourierMTEStoreData() failed [" + _1.ToString() + "].");
			return ((int)Error.OperationFailed);
		}
		Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::Write(): " + "Operation success.");
		return ((int)Error.OK);
	}





	public override int Download()
	{
		// Always returns OperationNotSupported (4).
		return ((int)Error.OperationNotSupported);
	}





	public unsafe void SetGlobalOnline(sbyte* pName, sbyte* pValue)
	{
		// The caller owns both native strings, and this does not check IsOpened or bridge
		// initialization.
		ACourierMTEDll.CourierMTESetGlobalOnline(pName, pValue);
	}





	public override unsafe int Upload()
	{
		// Upload skips the bridge-initialization check; -1 stands when the bridge throws, so a
		// swallowed exception returns -1.
		int inRetCode = (-1);
		string pFilePath = Path.Combine(FilePath, FileName);
		Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::Upload(): " + pFilePath);
		sbyte* pcFileNameN;
		if (String.IsNullOrEmpty(pFilePath))
		{
			pcFileNameN = null;
		}
		else
		{
			pcFileNameN = ToNativeString(pFilePath);
		}
		try
		{
			inRetCode = ACourierMTEDll.CourierMTESendToDevice(pcFileNameN, m_nBlockId);
		}
		catch (Exception pExcp)
		{
			Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::Upload(): " + pExcp.Message);
		}
		FreeNativeString(pcFileNameN);
		// Cancellation is checked before the return code, so a cancelled upload reports OK even
		// when the bridge returned an error.
		if (IsProccessCanceled())
		{
			Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::Upload(): " + "Operation canceled.");
			return ((int)Error.OK);
		}
		if (inRetCode != 0)
		{
			int _ = inRetCode;
			Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::Upload(): " + "ACourierMTEDll::CourierMTESendToDevice() failed [" + _.ToString() + "].");
			// The raw bridge code is passed through, not mapped to OperationFailed.
			return inRetCode;
		}
		Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::Upload(): " + "Operation success.");
		return ((int)Error.OK);
	}





	public override void ReleaseDescriptor()
	{
		if (IsOpened())
		{
			// The code starts at -1, so a thrown release is logged as a failure; the exception is
			// kept only for that log line.
			int inRetCode = (-1);
			Exception pExcp = null;
			try
			{
				inRetCode = ACourierMTEDll.CourierMTEReleaseData(FileId);
			}
			catch (Exception E)
			{
				pExcp = E;
				Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::ReleaseDescriptor(): " + pExcp.Message);
			}
			if (0 != inRetCode)
			{
				int _ = inRetCode;
				Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::ReleaseDescriptor(): " + "CourierMTEReleaseData() failed [" + _.ToString() + "]. Can't release file descriptor.");
			}
			else
			{
				Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::ReleaseDescriptor(): " + "CourierMTEReleaseData() suceess. File descriptor released.");
			}
			// The id is reset even when the release fails, so the object always reads as closed
			// afterward.
			m_lFileId = IdxInitValue;
		}
	}





	[return: MarshalAs(UnmanagedType.U1)]
	public override bool IsOpened()
	{
		// An id of 0 or more means open; for example 0 is open and -1 is closed.
		return ((FileId >= 0) ? true : false);
	}





/*---------------------------------------------------------------------------*
 *   P R O P E R T I E S                                                     *
 *---------------------------------------------------------------------------*/

	public virtual unsafe int Create()
	{
		// Creates a new native file from Type, Model, Language and the optional Issue, stores it
		// to FilePath/FileName through Write, then releases it, so the object ends closed whatever
		// happens. It returns InvalidParams (2) if any of the first three or the path parts are
		// empty.
		if (false == DriverManager.GetInstance().MTEBridgeInitialized)
		{
			Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::Create(): " + "CourierMTEBridge library is not initialized.");
			Debug.Unindent();
			DateTime T = System.DateTime.Now;
			Debug.Write(T.ToLongTimeString());
			Debug.WriteLine(" " + "Studio::Data::Driver::Courier::ACourierMTEFile::Create" + "() end.");
			Debug.Flush();
			return ((int)Error.LibraryNotInitialized);
		}
		Error inRetCode = Error.OK;
		if ((!String.IsNullOrEmpty(Type)) && (!String.IsNullOrEmpty(Model)) && (!String.IsNullOrEmpty(Language)))
		{
			if ((!String.IsNullOrEmpty(FilePath)) && (!String.IsNullOrEmpty(FileName)))
			{
				// Any file already open is released first, so its id is not overwritten while
				// still held by the bridge.
				ReleaseDescriptor();
				sbyte* pModel;
				if (Type == null)
				{
					pModel = null;
				}
				else
				{
					pModel = ToNativeString(Type);
				}
				sbyte* pLanguage;
				if (Model == null)
				{
					pLanguage = null;
				}
				else
				{
					pLanguage = ToNativeString(Model);
				}
				sbyte* pComment;
				if (Language == null)
				{
					pComment = null;
				}
				else
				{
					pComment = ToNativeString(Language);
				}
				sbyte* pIssue;
				if (Issue == null)
				{
					pIssue = null;
				}
				else
				{
					pIssue = ToNativeString(Issue);
				}
				try
				{
					// By position the call receives Type, Model, Issue and Language, in that
					// order; a null Issue passes a null pointer.
					m_lFileId = ACourierMTEDll.CourierMTENewFileEx(pModel, pLanguage, pIssue, pComment);
				}
				catch (Exception pExcp)
				{
					Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::Create(): " + pExcp.Message);
					Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::Create(): " + "CourierMTENewFile() failed - exception occured.");
				}
				FreeNativeString(pModel);
				FreeNativeString(pLanguage);
				FreeNativeString(pComment);
				FreeNativeString(pIssue);
				// If creation fails, this returns before the strings are reused; they were already
				// freed above, and no release is needed since the id is negative.
				if (IsOpened() == false)
				{
					int _1 = FileId;
					Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::Create(): " + "CourierMTENewFile() failed [" + _1.ToString() + "].");
					return ((int)Error.OperationFailed);
				}
				// A Write failure turns into OperationFailed, but execution still falls through to
				// the release below.
				int _2 = Write();
				if (0 != _2)
				{
					int _3 = _2;
					Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::Create(): " + "Write(): failed [" + _3.ToString() + "].");
					inRetCode = Error.OperationFailed;
				}
				ReleaseDescriptor();
				return (int) inRetCode;
			}
			Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::Create(): " + "File path or name null or empty.");
			return ((int)Error.InvalidParams);
		}
		Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::Create(): " + "Type, Model or Language null or empty.");
		return ((int)Error.InvalidParams);
	}





	/// <summary>
	/// Read-only, because only Read, Create and ReleaseDescriptor may change the id.
	/// </summary>
	public int FileId
	{
		get
		{
			return m_lFileId;
		}
	}



	public int BlockId
	{
		get
		{
			return m_nBlockId;
		}
		set
		{
			m_nBlockId = value;
		}
	}



	/// <summary>
	/// Write-only: when the file is closed, the value is dropped with a log line; a bridge failure
	/// is only logged.
	/// </summary>
	public virtual unsafe string UserHeaderDescription
	{
		set
		{
			if (IsOpened() == false)
			{
				Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::UserHeaderDescription::set(): " + "File is not opened - can't write description.");
				return;
			}
			sbyte* pcEntityComment;
			if (value == null)
			{
				pcEntityComment = null;
			}
			else
			{
				pcEntityComment = ToNativeString(value);
			}
			int _ = 0;
			try
			{
				_ = ACourierMTEDll.CourierMTESetFileComment(FileId, pcEntityComment);
			}
			catch (Exception pExcp)
			{
				Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::UserHeaderDescription::set(): " + pExcp.Message);
			}
			FreeNativeString(pcEntityComment);
			if (0 != _)
			{
				int _1 = _;
				Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::UserHeaderDescription::set(): " + "CourierMTESetFileComment() failed [" + _1.ToString() + "].");
			}
		}
	}



	/// <summary>
	/// Returns -1 when the file is closed, when the bridge throws, or when it returns a negative
	/// count; otherwise it returns the count.
	/// </summary>
	public virtual int GetStringsNumber()
	{
		if (IsOpened() == false)
		{
			Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::GetStringsNumber(): " + "File is not opened - can't get strings number.");
			return (-1);
		}
		int _ = (-1);
		try
		{
			_ = ACourierMTEDll.CourierMTEGetStringNumber(FileId);
		}
		catch (Exception pExcp)
		{
			Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::GetStringsNumber(): " + pExcp.Message);
		}
		if (_ < 0)
		{
			int _1 = _;
			Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::GetStringsNumber(): " + "CourierMTEGetStringNumber() failed [" + _1.ToString() + "].");
			return (-1);
		}
		return _;
	}



	/// <summary>
	/// The index goes before FileId in the bridge call, and failures are only logged, so callers
	/// cannot detect them.
	/// </summary>
	public virtual unsafe void SetString(int index, string value)
	{
		if (IsOpened() == false)
		{
			Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::SetString(): " + "File is not opened - can't set item value.");
			return;
		}
		sbyte* pString;
		if (value == null)
		{
			pString = null;
		}
		else
		{
			pString = ToNativeString(value);
		}
		int _ = 0;
		try
		{
			_ = ACourierMTEDll.CourierMTESetStringAt(index, FileId, pString);
		}
		catch (Exception pExcp)
		{
			Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::SetString(): " + pExcp.Message);
		}
		FreeNativeString(pString);
		if (0 != _)
		{
			int _1 = _;
			Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::SetString(): " + "CourierMTESetStringAt() failed [" + _1.ToString() + "].");
		}
	}



	/// <summary>
	/// The text at the index, or null when the file is closed or the bridge fails (only logged).
	/// </summary>
	public virtual unsafe string GetString(int index)
	{
		if (IsOpened() == false)
		{
			Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::GetString(): " + "File is not opened - can't get item value.");
			return null;
		}
		sbyte* pString = null;
		int _ = 0;
		try
		{
			// The bridge sets pString through its address; the text is copied up to its terminator
			// into a managed string, and this code does not free the pointer.
			_ = ACourierMTEDll.CourierMTEGetStringAt(index, FileId, &pString);
		}
		catch (Exception pExcp)
		{
			Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::GetString(): " + pExcp.Message);
			return null;
		}
		if (0 != _)
		{
			Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEFile::GetString(): " + "CourierMTEGetStringAt() failed [" + _.ToString() + "].");
			return null;
		}
		return (pString == null) ? null : new string(pString);
	}



	/// <summary>
	/// Calls the bridge directly with no open or initialization check.
	/// </summary>
	public int MaxStringLength
	{
		get
		{
			return (int) ACourierMTEDll.CourierMTEGetMaximumStringLength();
		}
	}





/*---------------------------------------------------------------------------*
 *   H E L P E R   M E T H O D S                                             *
 *---------------------------------------------------------------------------*/

	[HandleProcessCorruptedStateExceptions]
	protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool A_0)
	{
		// On disposal, OnBegin runs inside try, so base.Dispose(true) runs even if it throws; this
		// does not call ReleaseDescriptor.
		if (A_0)
		{
			try
			{
				OnBegin();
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



	private static unsafe sbyte* ToNativeString(string value)
	{
		// The copy lives on the unmanaged global heap and must go back through FreeNativeString; a
		// null string gives a null pointer.
		return (sbyte*) Marshal.StringToHGlobalAnsi(value).ToPointer();
	}



	private static unsafe void FreeNativeString(void* pString)
	{
		// FreeHGlobal does nothing for a null pointer, so the null paths set for empty strings
		// need no separate check.
		Marshal.FreeHGlobal(new IntPtr(pString));
	}





} // End Of ACourierMTEFile
} // End Of Namespace
