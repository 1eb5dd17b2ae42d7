/*
 * Static wrapper around the native S30 functions. A caller connects, fetches a directory or files
 * structure file, parses stations or files from it, and then reads the parsed entries one index at
 * a time. The count and per-index getters take no handle, so they read whatever the latest parse
 * produced and must come after it. s_iProgress and s_iCancel are process-wide statics shared by
 * every caller. Progress reaches subscribers through the static ProgressChanged event, and
 * RaiseProgressChanged logs a throwing handler instead of passing the exception on. Most wrappers
 * log the native result and return it unchanged.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Threading;

using Studio.Data.Driver.File;
using Studio.Data.Model;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.Iec103.S30
{
	public partial class Iec103S30
	{
		/// <summary>
		/// Set to 1 by ActionCancel; nothing in this class clears it after an operation, only
		/// ResetCancel sets it back to 0.
		/// </summary>
		private static int s_iCancel;

		private static int s_iProgress;

		public static event EventHandler<AProgressMonitorEventArgs> ProgressChanged;

		public static void ActionCancel()
		{
			s_iCancel = 1;
		}

		public static void ResetCancel()
		{
			s_iCancel = 0;
		}

		public static int RetrieveDirStructFile()
		{
			// The thread from SetupProgressAndCancel is joined only after the blocking native
			// retrieve returns and progress is set to 100. The thread gets 2000 ms to finish
			// before it is aborted.
			Thread thread = SetupProgressAndCancel();
			int result = AIec103FileDll.Iec103S30RetrieveDirStructFile();
			s_iProgress = 100;
			if (!thread.Join(2000))
			{
				System.Diagnostics.Debug.WriteLine("Aborting progressThread");
				thread.Abort();
			}
			System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Iec103::S30::Iec103S30::RetrieveDirStructFile(): " + $"Leaving function [return statement code: '{result}'].");
			return result;
		}

		public static int ParseStationsFromDirStructFile()
		{
			int result = AIec103FileDll.Iec103S30ParseStationsFromDirStructFile();
			System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Iec103::S30::Iec103S30::ParseStationsFromDirStructFile(): " + $"Leaving function [return statement code: '{result}'].");
			return result;
		}

		public static int ParseFilesFromDataStructFile(bool bOnlyDistRecs)
		{
			int result = AIec103FileDll.Iec103S30ParseFilesFromDataStructFile(bOnlyDistRecs);
			System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Iec103::S30::Iec103S30::ParseFilesFromDataStructFile(): " + $"Leaving function [return statement code: '{result}'].");
			return result;
		}

		public static int Connect()
		{
			return AIec103FileDll.Iec103S30Connect();
		}

		public static void Disconnect()
		{
			AIec103FileDll.Iec103S30Disconnect();
		}

		public static int CreateProt(bool bFormatExcel)
		{
			int result = AIec103FileDll.Iec103S30CreateProt(bFormatExcel);
			System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Iec103::S30::Iec103S30::CreateProt(): " + $"Leaving function [return statement code: '{result}'].");
			return result;
		}

		public static int GetStationsCount()
		{
			int result = AIec103FileDll.Iec103S30GetStationsCount();
			System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Iec103::S30::Iec103S30::GetStationsCount(): " + $"Leaving function [returned value: '{result}'].");
			return result;
		}

		public static unsafe string GetStationName(int index)
		{
			// new string(sbyte*) reads up to the first zero byte with the default encoding and
			// gives an empty string for a null pointer; index goes to native code with no range
			// check.
			string value = new string(AIec103FileDll.Iec103S30GetStationName(index));
			System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Iec103::S30::Iec103S30::GetStationName(): " + $"Leaving function [returned value: '{value}'].");
			return value;
		}

		public static unsafe string GetStationFeldName(int index)
		{
			string value = new string(AIec103FileDll.Iec103S30GetStationFeldName(index));
			System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Iec103::S30::Iec103S30::GetStationFeldName(): " + $"Leaving function [returned value: '{value}'].");
			return value;
		}

		public static int GetFilesCount()
		{
			int result = AIec103FileDll.Iec103S30GetFilesCount();
			System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Iec103::S30::Iec103S30::GetFilesCount(): " + $"Leaving function [returned value: '{result}'].");
			return result;
		}

		public static unsafe string GetFileName(int index)
		{
			string value = new string(AIec103FileDll.Iec103S30GetFileName(index));
			System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Iec103::S30::Iec103S30::GetFileName(): " + $"Leaving function [returned value: '{value}'].");
			return value;
		}

		public static unsafe string GetFileStfNr(int index)
		{
			string value = new string(AIec103FileDll.Iec103S30GetFileStfNr(index));
			System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Iec103::S30::Iec103S30::GetFileStfNr(): " + $"Leaving function [returned value: '{value}'].");
			return value;
		}

		public static unsafe string GetFileDate(int index)
		{
			string value = new string(AIec103FileDll.Iec103S30GetFileDate(index));
			System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Iec103::S30::Iec103S30::GetFileDate(): " + $"Leaving function [returned value: '{value}'].");
			return value;
		}

		public static unsafe string GetFileTime(int index)
		{
			string value = new string(AIec103FileDll.Iec103S30GetFileTime(index));
			System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Iec103::S30::Iec103S30::GetFileTime(): " + $"Leaving function [returned value: '{value}'].");
			return value;
		}

		public static int RetrieveStationNewSFDFiles(string stationName, IList<S30FileInfo> localFiles, IList<S30FileInfo> toFillNewRemoteFiles)
		{
			// Returns 1 for an empty station name or a null output list; otherwise it returns the
			// first nonzero retrieve or parse code, or 0 after filtering. For station "A", the
			// structure file of "/ils/tmp/tra/A/" is fetched and parsed with bOnlyDistRecs true.
			if (string.IsNullOrEmpty(stationName) || toFillNewRemoteFiles == null)
			{
				return 1;
			}
			string remoteDir = $"/ils/tmp/tra/{stationName}/";
			string empty = string.Empty;
			int result = RetrieveFilesStructFile(remoteDir, empty, empty, true);
			if (result != 0)
			{
				return result;
			}
			// A fresh list is used because the parse helper appends without clearing. The remote
			// entries, localFiles and the output list then go to FilterOutNewSFDFiles.
			List<S30FileInfo> list = new List<S30FileInfo>();
			result = ParseAndListFilesFromDataStructFile(list, true);
			if (result != 0)
			{
				return result;
			}
			FilterOutNewSFDFiles(localFiles, list, toFillNewRemoteFiles);
			System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Iec103::S30::Iec103S30::RetrieveStationNewSFDFiles(): " + $"Leaving function [return statement code: '{0}'].");
			return 0;
		}

		public static int ParseAndListFilesFromDataStructFile(IList<S30FileInfo> toFillList, bool bOnlyDistRecs)
		{
			// Returns 1 for a null list or the parse code on failure. On success it appends one
			// entry per file, holding name, date and time, without clearing the list, so reusing a
			// list duplicates entries. A count of 0 adds nothing and still returns 0.
			if (toFillList == null)
			{
				return 1;
			}
			int result = ParseFilesFromDataStructFile(bOnlyDistRecs);
			if (result != 0)
			{
				return result;
			}
			int filesCount = GetFilesCount();
			if (filesCount > 0)
			{
				for (int i = 0; i < filesCount; i++)
				{
					S30FileInfo s30FileInfo = new S30FileInfo();
					s30FileInfo.Name = GetFileName(i);
					s30FileInfo.Date = GetFileDate(i);
					s30FileInfo.Time = GetFileTime(i);
					toFillList.Add(s30FileInfo);
				}
			}
			return 0;
		}

		private static void RaiseProgressChanged(object sender, AProgressMonitorEventArgs e)
		{
			try
			{
				raise_ProgressChanged(sender, e);
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Iec103::S30::Iec103S30::RaiseProgressChanged(): " + "Exception occurred on progress change event raise.");
				System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Iec103::S30::Iec103S30::RaiseProgressChanged(): " + ex.Message);
			}
		}

		[SpecialName]
		protected static void raise_ProgressChanged(object sender, AProgressMonitorEventArgs e)
		{
			// Copying the event to a local first means an unsubscribe on another thread between
			// the null check and the call cannot lead to invoking null.
			EventHandler<AProgressMonitorEventArgs> progressChanged = Iec103S30.ProgressChanged;
			if (progressChanged != null)
			{
				progressChanged(sender, e);
			}
		}
	}
}
