/*
 * Declares the P/Invoke entry points of CourierMTE.dll, every one with ANSI strings and the cdecl
 * convention, and adds three helpers that marshal managed strings for them. Each helper converts
 * its string arguments to unmanaged ANSI buffers with Module1.ToAnsiString, makes one native call
 * and releases its input buffers with Module1.FreeString. SetDataModelsPath reads two install
 * locations from the registry, passes each through ADll.CheckDirectory and hands them to
 * CourierMTEInit. It returns 0, -1 or -2. GetDefaultFilePath and SetUILanguage return the engine's
 * integer status unchanged.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Diagnostics;
using Studio.Globalization;
using Studio.Logger;
using Studio.Data.Driver.File;



namespace Studio.Data.Driver.Courier
{
	/// <summary>
	/// Holds no instance fields; every member is static, so the struct only groups the imports and
	/// the helpers that wrap them.
	/// </summary>
	public struct ACourierMTEDll
	{
		#region imported functions from CourierMTE.dll

		/// <summary>
		/// SetDataModelsPath is the caller in this document; it passes a null pointer for either
		/// directory whose path string is empty.
		/// </summary>
		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern unsafe Int32 CourierMTEInit(sbyte* courierDirectory, sbyte* textLoadersDirectory);

		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern Int32 CourierMTEShut();

		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern Int32 CourierMTEGetTypeCount();

		/// <summary>
		/// The lookups below form a hierarchy. Model counts and names take a type index, and
		/// language counts, names and comments take a type and a model index. So a language is
		/// addressed by the triple of type, model and language indices.
		/// </summary>
		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern unsafe Int32 CourierMTEGetTypeName(Int32 typeIdx, sbyte** pStrName);
		
		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern Int32 CourierMTEGetModelCount(Int32 typeIdx);

		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern unsafe Int32 CourierMTEGetModelName(Int32 typeIdx, Int32 modelIdx, sbyte** pStrName);

		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern Int32 CourierMTEGetLanguageCount(Int32 typeIdx, Int32 modelIdx);

		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern unsafe Int32 CourierMTEGetLanguageName(Int32 typeIdx, Int32 modelIdx, Int32 languageIdx, sbyte** pStrName);

		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern unsafe Int32 CourierMTEGetComment(Int32 typeIdx, Int32 modelIdx, Int32 languageIdx, sbyte** pStrName);


		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern Int32 CourierMTENewFile(Int32 typeIdx, Int32 modelIdx, Int32 languageIdx);
		
		/// <summary>
		/// Name-based counterpart of CourierMTENewFile: type, model, issue and language are given
		/// as ANSI strings rather than as indices.
		/// </summary>
		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern unsafe Int32 CourierMTENewFileEx(
			sbyte* typeName, sbyte* modelName, sbyte* modelIssue, sbyte* language);

		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern unsafe Int32 CourierMTELoadFile(sbyte* sFileName);

		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern unsafe Int32 CourierMTEStoreData(Int32 lFileId, sbyte* sFileName);

		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern Int32 CourierMTEReleaseData(Int32 lFileId);
		
		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern unsafe Int32 CourierMTEGetFileComment(Int32 lFileId, sbyte** str);

		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern unsafe Int32 CourierMTESetFileComment(Int32 lFileId, sbyte* sComment);

		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern Int32 CourierMTEGetStringNumber(Int32 lFileId);
		
		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern unsafe Int32 CourierMTEGetStringAt(Int32 stringIdx, Int32 lFileId, sbyte** str);

		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern unsafe Int32 CourierMTESetStringAt(Int32 stringIdx, Int32 lFileId, sbyte* sValue);

		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern unsafe Int32 CourierMTESetGlobalOnline(sbyte* szName, sbyte* szValue);

		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern unsafe Int32 CourierMTESendToDevice(sbyte* szFileName, Int32 block);

		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern unsafe Int32 CourierMTESetUILanguage(sbyte* szCultureName);

		/// <summary>
		/// Hands back the file name through defFileName. GetDefaultFilePath wraps this call and
		/// reads that pointer only when the status is 0.
		/// </summary>
		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern unsafe Int32 CourierMTEGetDefFileName(sbyte* typeName,
			                                                        sbyte* modelName,
			                                                        sbyte* modelIssue,
			                                                        sbyte* language,
			                                                        sbyte** defFileName);

		[DllImport("CourierMTE.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
		public static extern Int32 CourierMTEGetMaximumStringLength();

		#endregion

		#region Internal specific methods

		/// <summary>
		/// Builds two directories and starts the engine with them. The first is the Courier install
		/// directory from the registry joined with the menu language data-model folder. The second
		/// is another registry value joined with ACourierDll.S1StudioDir. Returns -1 when the first
		/// registry read yields null, -2 when CourierMTEInit throws (including when the DLL cannot
		/// be found) and 0 otherwise.
		/// </summary>
		internal static unsafe Int32 SetDataModelsPath()
		{
			sbyte* szLngDataModelsPath;
			sbyte* szTextLoadersPath;
			String strLngDataModelsPath;
			String strTextLoadersPath;
			String strCourierDirPath;
			String strRegistryKey = ACourierDll.CourierDataModelsRegistryKey;
			String strRegistryName = ACourierDll.StudioInstallDirRegistryName;
			String strDefValue = string.Empty;
			strCourierDirPath = ADll.GetValueFromRegistry(strRegistryKey, strRegistryName, strDefValue);
			// Only a null result aborts here; no buffer has been allocated yet, so this return
			// needs no cleanup.
			if ((strCourierDirPath == null))
			{
				return -1;
			}
			strLngDataModelsPath = Path.Combine(strCourierDirPath, ACourierDll.CourierMenuLngDataModelsDir);
			// Both the install directory and the derived data-model directory go through
			// ADll.CheckDirectory before the engine sees them.
			ADll.CheckDirectory(strCourierDirPath);
			ADll.CheckDirectory(strLngDataModelsPath);
			if (string.IsNullOrEmpty(strLngDataModelsPath))
			{
				szLngDataModelsPath = null;
			}
			else
			{
				szLngDataModelsPath = Module1.ToAnsiString(strLngDataModelsPath);
			}
			// Text loader directory: the registry value under ACourierDll.FennozaS1RegistryKey
			// joined with ACourierDll.S1StudioDir.
			strTextLoadersPath = Path.Combine(ADll.GetValueFromRegistry(ACourierDll.FennozaS1RegistryKey, ACourierDll.FennozaS1PathRegistryName, strDefValue), ACourierDll.S1StudioDir);
			ADll.CheckDirectory(strTextLoadersPath);
			if (string.IsNullOrEmpty(strTextLoadersPath))
			{
				szTextLoadersPath = null;
			}
			else
			{
				szTextLoadersPath = Module1.ToAnsiString(strTextLoadersPath);
			}
			// The inner try logs any exception from the native call to the debug output and the
			// event log, then turns it into -2. The outer finally frees both ANSI buffers on every
			// return path, including those early returns.
			try
			{
				try
				{
					Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEDll::SetDataModelsPath(): " + "szLngDataModelsPath: ");
					Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEDll::SetDataModelsPath(): " + new string(szLngDataModelsPath));
					Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEDll::SetDataModelsPath(): " + "szTextLoadersPath: ");
					Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEDll::SetDataModelsPath(): " + new string(szTextLoadersPath));
					// A DllNotFoundException raised when CourierMTE.dll cannot be loaded lands in
					// the first catch and any other exception in the second; both yield -2.
					CourierMTEInit(szLngDataModelsPath, szTextLoadersPath);
				}
				catch (DllNotFoundException nf)
				{
					Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEDll::SetDataModelsPath(): " + nf.Message);
					EventLogger.Instance.WriteError(nf.Message);
					return -2;
				}
				catch (Exception ex)
				{
					Debug.WriteLine("Studio::Data::Driver::Courier::ACourierMTEDll::SetDataModelsPath(): " + ex.ToString());
					EventLogger.Instance.WriteError(ex.Message);
					return -2;
				}
				
				return 0;
			}
			finally
			{
				// Each buffer is freed only if it was allocated, so a null pointer never reaches
				// Module1.FreeString from this method.
				if (szLngDataModelsPath != null)
				{
					Module1.FreeString(szLngDataModelsPath);
				}
				if (szTextLoadersPath != null)
				{
					Module1.FreeString(szTextLoadersPath);
				}
			}
		}

		/// <summary>
		/// Asks the engine for the default (reference) menu text file of a device type, model,
		/// issue and language; returns the engine's status (0 on success) and the path.
		/// </summary>
		public static unsafe Int32 GetDefaultFilePath(String type, String model, String issue, String language, ref String defaultFilePath)
		{
			// Null arguments become empty strings, so each of the four buffers is always allocated
			// and the finally block can free them without checks.
			sbyte* szType = Module1.ToAnsiString(type ?? string.Empty);
			sbyte* szModel = Module1.ToAnsiString(model ?? string.Empty);
			sbyte* szIssue = Module1.ToAnsiString(issue ?? string.Empty);
			sbyte* szLanguage = Module1.ToAnsiString(language ?? string.Empty);
			sbyte* szDefFileName = null;
			try
			{
				Int32 num = CourierMTEGetDefFileName(szType, szModel, szIssue, szLanguage, &szDefFileName);
				// On a non-zero status defaultFilePath keeps whatever value the caller passed in;
				// on success a null pointer from the engine becomes an empty string.
				if (num == 0)
				{
					defaultFilePath = (szDefFileName == null) ? string.Empty : new string(szDefFileName);
				}
				return num;
			}
			finally
			{
				Module1.FreeString(szType);
				Module1.FreeString(szModel);
				Module1.FreeString(szIssue);
				Module1.FreeString(szLanguage);
			}
		}

		/// <summary>
		/// Sets the engine's UI culture. A null or empty culture name is sent as a null pointer,
		/// and the engine's status is returned as is.
		/// </summary>
		internal static unsafe Int32 SetUILanguage(String sCultureName)
		{
			sbyte* szCultureName;
			if (string.IsNullOrEmpty(sCultureName))
			{
				szCultureName = null;
			}
			else
			{
				szCultureName = Module1.ToAnsiString(sCultureName);
			}
			
			Int32 num = CourierMTESetUILanguage(szCultureName);
			// Here FreeString can receive null when no culture name was given, unlike SetDataModelsPath,
			// which guards the free.
			Module1.FreeString(szCultureName);
			return num;
		}

		#endregion
	}
}
