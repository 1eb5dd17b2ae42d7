using System;
using System.Collections.Generic;
using System.Threading;

using Studio.Data.Driver.File;
using Studio.Data.Model;
using Studio.Data.Driver.IEC103DllWrapper;

namespace Studio.Data.Driver.Iec103.S30
{
	/// <summary>
	/// The progress and cancel cells the bridge uses during an S30 transfer, the listing of a
	/// station folder and the choice of the records not yet held locally.
	/// </summary>
	public partial class Iec103S30
	{
		/// <summary>
		/// Lists the files of a remote folder into the data structure file, filtered by name and
		/// date; returns the bridge's code.
		/// </summary>
		public static unsafe int RetrieveFilesStructFile(string remoteDir, string filterName, string filterDate, bool bOnlyDistRecs)
		{
			Thread thread = SetupProgressAndCancel();
			sbyte* pcRemoteDir = Module1.pw(remoteDir);
			sbyte* pcFilterName = Module1.pw(filterName);
			sbyte* pcFilterDate = Module1.pw(filterDate);
			int result;
			try
			{
				result = AIec103FileDll.Iec103S30RetrieveFilesStructFile(pcRemoteDir, pcFilterName, pcFilterDate, bOnlyDistRecs);
			}
			finally
			{
				Module1.vz(pcRemoteDir);
				Module1.vz(pcFilterName);
				Module1.vz(pcFilterDate);
			}
			s_iProgress = 100;
			if (!thread.Join(2000))
			{
				System.Diagnostics.Debug.WriteLine("Aborting progressThread");
				thread.Abort();
			}
			System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Iec103::S30::Iec103S30::RetrieveFilesStructFile(): " + $"Leaving function [return statement code: '{result}'].");
			return result;
		}

		/// <summary>
		/// Adds to toFillNewRemoteFiles each remote record whose name no local file has (names
		/// compared without case); a null local list counts as empty.
		/// </summary>
		private static void FilterOutNewSFDFiles(IList<S30FileInfo> localFiles, IList<S30FileInfo> remoteFiles, IList<S30FileInfo> toFillNewRemoteFiles)
		{
			HashSet<string> localNames = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
			if (localFiles != null)
			{
				foreach (S30FileInfo localFile in localFiles)
				{
					localNames.Add(localFile.Name);
				}
			}
			foreach (S30FileInfo remoteFile in remoteFiles)
			{
				if (!localNames.Contains(remoteFile.Name))
				{
					toFillNewRemoteFiles.Add(remoteFile);
				}
			}
		}

		/// <summary>
		/// Hands the addresses of the progress and cancel cells to the bridge and starts the
		/// thread that reports the progress. The cells are static fields of a value type, which
		/// stay where they are, so the bridge may keep their addresses.
		/// </summary>
		private static unsafe Thread SetupProgressAndCancel()
		{
			s_iProgress = 0;
			int* pProgress;
			int* pCancel;
			fixed (int* p = &s_iProgress)
			{
				pProgress = p;
			}
			fixed (int* c = &s_iCancel)
			{
				pCancel = c;
			}
			AIec103FileDll.Iec103S30SetProgressPtr(pProgress);
			AIec103FileDll.Iec103S30SetCancelPtr(pCancel);
			Thread thread = AProgressMonitorThread.CreateNew("Iec103S30 progress", pProgress, RaiseProgressChanged);
			thread.Start();
			return thread;
		}
	}
}
