using System;
using System.Collections.Generic;
using System.Threading;

using Studio.Data.Driver.File;
using Studio.Data.Model;
using Studio.Data.Driver.IEC103DllWrapper;

namespace Studio.Data.Driver.Iec103.S30
{
	/// <summary>
	/// The S30 transfers that need more than one call or converted strings: listing a folder,
	/// extracting, deleting, changing folder, the choice of the records not yet held locally, and
	/// the progress and cancel cells the bridge uses meanwhile.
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
			sbyte* pcRemoteDir = Module1.ToAnsiString(remoteDir);
			sbyte* pcFilterName = Module1.ToAnsiString(filterName);
			sbyte* pcFilterDate = Module1.ToAnsiString(filterDate);
			int result;
			try
			{
				result = AIec103FileDll.Iec103S30RetrieveFilesStructFile(pcRemoteDir, pcFilterName, pcFilterDate, bOnlyDistRecs);
			}
			finally
			{
				Module1.FreeAnsiString(pcRemoteDir);
				Module1.FreeAnsiString(pcFilterName);
				Module1.FreeAnsiString(pcFilterDate);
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
		/// Copies a remote file to the target path, an SFD record converted to COMTRADE when
		/// asked; returns the bridge's code.
		/// </summary>
		public static unsafe int ExtractFile(string szRemoteFilePath, string szTargetFilePath, bool bConvertSFDtoComtrade, string szStfDate, string szStfTime)
		{
			Thread thread = SetupProgressAndCancel();
			sbyte* pcRemoteFilePath = Module1.ToAnsiString(szRemoteFilePath);
			sbyte* pcTargetFilePath = Module1.ToAnsiString(szTargetFilePath);
			sbyte* pcStfDate = Module1.ToAnsiString(szStfDate);
			sbyte* pcStfTime = Module1.ToAnsiString(szStfTime);
			int result;
			try
			{
				result = AIec103FileDll.Iec103S30ExtractFile(pcRemoteFilePath, pcTargetFilePath, bConvertSFDtoComtrade, pcStfDate, pcStfTime);
			}
			finally
			{
				Module1.FreeAnsiString(pcRemoteFilePath);
				Module1.FreeAnsiString(pcTargetFilePath);
				Module1.FreeAnsiString(pcStfDate);
				Module1.FreeAnsiString(pcStfTime);
			}
			s_iProgress = 100;
			if (!thread.Join(2000))
			{
				System.Diagnostics.Debug.WriteLine("Aborting progressThread");
				thread.Abort();
			}
			System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Iec103::S30::Iec103S30::ExtractFile(): " + $"Leaving function [return statement code: '{result}'].");
			return result;
		}

		public static unsafe int ChangeDir(string strPath)
		{
			sbyte* pcPath = Module1.ToAnsiString(strPath);
			try
			{
				return AIec103FileDll.Iec103S30ChangeDir(pcPath);
			}
			finally
			{
				Module1.FreeAnsiString(pcPath);
			}
		}

		public static unsafe int DeleteFile(string remoteFileName)
		{
			sbyte* pcRemoteFileName = Module1.ToAnsiString(remoteFileName);
			try
			{
				return AIec103FileDll.Iec103S30DeleteFile(pcRemoteFileName);
			}
			finally
			{
				Module1.FreeAnsiString(pcRemoteFileName);
			}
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
