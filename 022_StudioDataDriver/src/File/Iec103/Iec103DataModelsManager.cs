/*
 * Moves a device's data model through the native IEC 103 file library. Download reads the device's
 * model into the FilePath folder. The two Upload overloads send a model to the device, one of them
 * from the file FilePath plus FileName. ReplaceDataModelText starts the native replace-text GUI.
 * Each entry point first checks that the driver manager reports the bridge as initialized, then
 * calls native code inside try/catch, where the result starts at -1. Download and the uploads pin
 * the progress integer, and Download also pins the cancel integer, so native code can update them
 * during the call. ToError then maps the native code to an Error value.
 */
using System;
using System.IO;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

using Studio.Data.Driver.File;
using Studio.Data.Driver.Iec103;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.File.Iec103
{
	public class Iec103DataModelsManager : AFileProgressed
	{
		/// <summary>
		/// Success, Conn_Fail and Invalid_Model_On_Dev share their values with OK, NoConnection and
		/// InvalidModelOnDevice, so one switch cannot use both names of a value as case labels, and
		/// ToString may print either name.
		/// </summary>
		public enum Error
		{
			OK = 0,
			LibraryNotInitialized = 1,
			OperationFailed = 2,
			InvalidParameters = 3,
			NoConnection = 4,
			OperationCanceled = 5,
			InvalidModelOnDevice = 6,
			// Names the data models worker uses
			Success = OK,
			Conn_Fail = NoConnection,
			Invalid_Model_On_Dev = InvalidModelOnDevice
		}

		/// <summary>
		/// Read by both Upload overloads: true passes Iec103True to native code, while false, the
		/// constructor's default, passes Iec103False.
		/// </summary>
		public bool ForceSend
		{
			get;
			set;
		}

		public Iec103DataModelsManager() : base()
		{
			ForceSend = false;
		}

		public virtual unsafe Error ReplaceDataModelText(string fileName)
		{
			if (!DriverManager.GetInstance().IEC103BridgeInitialized)
			{
				System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Iec103::Iec103DataModelsManager::ReplaceDataModelText(): " + "Iec103Bridge library is not initialized.");
				System.Diagnostics.Debug.Unindent();
				System.Diagnostics.Debug.Write(DateTime.Now.ToLongTimeString());
				System.Diagnostics.Debug.WriteLine(" " + "Studio::Data::Driver::File::Iec103::Iec103DataModelsManager::ReplaceDataModelText" + "() end.");
				System.Diagnostics.Debug.Flush();
				return Error.LibraryNotInitialized;
			}
			sbyte* nativeFileName = null;
			string ext = System.IO.Path.GetExtension(fileName) ?? string.Empty;
			string lower = (System.IO.Path.GetFileName(fileName) ?? string.Empty).ToLower();
			// Validation runs only while the GUI is not yet started. Otherwise nativeFileName
			// stays null and the null pointer goes to native code. Example: "G7.310" passes,
			// because its extension is ".310" and its lowercased name starts with 'g'.
			if (!IsReplaceDataModelTextStarted())
			{
				// The extension must be a dot followed by three characters, the first a digit:
				// ".310" passes, while ".x10" and ".31" are rejected.
				if (ext.Length != 4 || ext[0] != '.' || !char.IsDigit(ext, 1))
				{
					return Error.InvalidParameters;
				}
				// The check uses the lowercased name, so "G..." and "g..." both pass, and names
				// shorter than three characters are rejected.
				if (lower.Length < 3 || lower[0] != 'g')
				{
					return Error.InvalidParameters;
				}
				if (string.IsNullOrEmpty(fileName))
				{
					return Error.InvalidParameters;
				}
				nativeFileName = (sbyte*)Marshal.StringToHGlobalAnsi(fileName).ToPointer();
			}
			int result = -1;
			try
			{
				result = AIec103FileDll.Iec103StartReplaceTextGui(nativeFileName);
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Iec103::Iec103DataModelsManager::ReplaceDataModelText(): " + ex.Message);
			}
			// Only a native 0 gives OK; any nonzero code, including the -1 left by an exception,
			// gives OperationFailed and never OperationCanceled.
			return ((result != 0) ? Error.OperationFailed : Error.OK);
		}

		/// <summary>
		/// Reads the data model of the connected device into the folder FilePath.
		/// </summary>
		public virtual unsafe Error Download()
		{
			if (!DriverManager.GetInstance().IEC103BridgeInitialized)
			{
				return Error.LibraryNotInitialized;
			}
			// The ANSI copy of FilePath is freed in finally, so it is released whether the native
			// read succeeds, fails or throws.
			sbyte* pcFolder = Module1.ToAnsiString(FilePath);
			int result = -1;
			try
			{
				// Pinning holds both fields at fixed addresses while the native read runs, so it
				// can access them through the pointers; the pointers are invalid after the block.
				fixed (int* pProgress = &m_iProgress, pCancel = &m_iCancel)
				{
					result = AIec103FileDll.Iec103ReadOnlineModel(pcFolder, pProgress, pCancel);
				}
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Iec103::Iec103DataModelsManager::Download(): " + ex.Message);
			}
			finally
			{
				Module1.FreeAnsiString(pcFolder);
			}
			return ToError(result);
		}

		/// <summary>
		/// Sends the device's data model to the connected device (forced when ForceSend is set).
		/// </summary>
		public virtual unsafe Error Upload()
		{
			if (!DriverManager.GetInstance().IEC103BridgeInitialized)
			{
				return Error.LibraryNotInitialized;
			}
			int result = -1;
			try
			{
				// Only progress is pinned here, but ToError still reads the cancel field, so a
				// nonzero value left in it makes a failure of this call report OperationCanceled.
				fixed (int* pProgress = &m_iProgress)
				{
					result = AIec103FileDll.Iec103WriteOnlineModel(ForceSend ? AIec103FileDll.Iec103Bool_t.Iec103Bool_tEnum.Iec103True : AIec103FileDll.Iec103Bool_t.Iec103Bool_tEnum.Iec103False, pProgress);
				}
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Iec103::Iec103DataModelsManager::Upload(): " + ex.Message);
			}
			return ToError(result);
		}

		/// <summary>
		/// Sends the data model file FilePath\FileName (an MTE file) to the connected device.
		/// </summary>
		public virtual unsafe Error Upload(Studio.Data.Model.Configuration.DataDevice device)
		{
			if (!DriverManager.GetInstance().IEC103BridgeInitialized)
			{
				return Error.LibraryNotInitialized;
			}
			if (string.IsNullOrEmpty(FileName))
			{
				return Error.InvalidParameters;
			}
			// A null FilePath counts as empty, which leaves FileName alone as the path; FilePath
			// "C:\m" with FileName "a.mte" gives "C:\m\a.mte".
			sbyte* pcFile = Module1.ToAnsiString(System.IO.Path.Combine(FilePath ?? string.Empty, FileName));
			int result = -1;
			try
			{
				fixed (int* pProgress = &m_iProgress)
				{
					result = AIec103FileDll.Iec103WriteOnlineModelC(ForceSend ? AIec103FileDll.Iec103Bool_t.Iec103Bool_tEnum.Iec103True : AIec103FileDll.Iec103Bool_t.Iec103Bool_tEnum.Iec103False, pcFile, pProgress);
				}
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Iec103::Iec103DataModelsManager::Upload(): " + ex.Message);
			}
			finally
			{
				Module1.FreeAnsiString(pcFile);
			}
			return ToError(result);
		}

		/// <summary>
		/// A native 0 is OK; a cancelled transfer is OperationCanceled; anything else failed.
		/// </summary>
		private Error ToError(int result)
		{
			if (result == 0)
			{
				return Error.OK;
			}
			// Example: result -1 with the cancel field at 1 gives OperationCanceled, and with it
			// at 0 gives OperationFailed.
			return m_iCancel > 0 ? Error.OperationCanceled : Error.OperationFailed;
		}

		/// <summary>
		/// Any nonzero native value means started. If the call throws, result stays 0 and false is
		/// returned, so ReplaceDataModelText goes on to validate the name.
		/// </summary>
		public virtual bool IsReplaceDataModelTextStarted()
		{
			int result = 0;
			try
			{
				result = AIec103FileDll.Iec103IsReplaceTextGuiStarted();
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Iec103::Iec103DataModelsManager::IsReplaceDataModelTextStarted(): " + ex.Message);
			}
			return result != 0;
		}

		[HandleProcessCorruptedStateExceptions]
		protected override void Dispose(bool disposing)
		{
			// Managed cleanup runs first, with base.Dispose(true) in finally so the base still
			// disposes if that cleanup throws; the return stops a second base call with false.
			if (disposing)
			{
				try
				{
					DisposeManaged();
				}
				finally
				{
					base.Dispose(true);
				}
				return;
			}
			base.Dispose(false);
		}

		private void DisposeManaged()
		{
		}
	} // end of class Iec103DataModelsManager
}
