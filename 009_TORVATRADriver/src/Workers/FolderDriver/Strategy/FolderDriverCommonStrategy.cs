/*
 * Lists device types from an index XML, reads each type's per-file details, gets the selected
 * model files into a temporary download folder and installs them from there. Sources are a plain
 * folder, zip archives (.scdm, .cdm, .sdma, or a named archive) or an FTP/HTTP/HTTPS root. List
 * (or ReadDMA/ReadCDM) fills type elements and languages, GetDetails adds model files to each
 * type, Download sets each file's InstallPath, and Install consumes that path and then deletes the
 * temporary folder. Remote single-file downloads run as tasks in a fixed set of slots held in
 * static fields, so the static InitParallelDownload must run before any download. The owner's
 * Cancelling event routes into Cancel, which aborts any web request or client this instance holds
 * under lock(this).
 */
using Melrovex.Common;
using Melrovex.DescriptionReader;
using Melrovex.DescriptionReader.Data;
using Melrovex.Globalization;
using TORVATRA.Driver.Abstract;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Element;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.ModelFile.Courier;
using TORVATRA.Driver.ModelFile.IEC103;
using TORVATRA.Driver.ModelFile.Modbus;
using TORVATRA.Driver.Properties;
using TORVATRA.Logger;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.IO.Compression;
using System.Net;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using System.Xml;

namespace TORVATRA.Driver.Workers.FolderDriver.Strategy
{
	/// <summary>
	/// Strategy behind the folder driver's list, version-list, install and read-CDM interfaces.
	/// Subclasses supply the model-file factory (CreateNewFile), version listing (OnListVersions)
	/// and extra abort work (OnAbort). With the base CreateNewFile returning null, GetDetails
	/// creates no model files unless a subclass overrides it.
	/// </summary>
	public class FolderDriverCommonStrategy : TORVATRA.Driver.Workers.Interface.Strategy.IVersionListStrategy, TORVATRA.Driver.Workers.Interface.Strategy.IListStrategy, TORVATRA.Driver.Workers.Interface.Strategy.IStrategy, TORVATRA.Driver.Workers.Interface.Strategy.IInstallStrategy, TORVATRA.Driver.Workers.Interface.Strategy.IReadCDMStrategy
	{
		/// <summary>
		/// Work item handed to one parallel download task: the file to fetch, the temporary root it
		/// is written under, and the slot index the task must release when it finishes.
		/// </summary>
		private class DownloadParams
		{
			public TORVATRA.Driver.Interface.IModelFile modelFile;

			public string temporaryPath;

			/// <summary>
			/// Index into mDownloadThreadStatusFreeFlags; the finally block of
			/// DownloadDecompressedFileFromFtpHttp sets that flag back to true whatever the
			/// outcome.
			/// </summary>
			public int slotNumber;
		}

		/// <summary>
		/// Shared by every instance and sized to MaxParallelDownloadConnections by
		/// InitParallelDownload; it is null until that call.
		/// </summary>
		private static Task[] mDownloadThreadArray;

		/// <summary>
		/// true means the slot at that index is free. Reads and writes go through
		/// mLockDownloadThreadStatusFreeFlagsObj, because download tasks release slots from other
		/// threads.
		/// </summary>
		private static bool[] mDownloadThreadStatusFreeFlags;

		private static object mLockDownloadThreadStatusFreeFlagsObj;

		private static object mLockDownloadThreadExceptionStatusObj;

		/// <summary>
		/// First exception that faulted a download task in the current batch; later faults are
		/// dropped. DownloadDecompressedFile rethrows it once every slot is free again.
		/// </summary>
		private static Exception mLastDownloadThreadException;

		/// <summary>
		/// Progress sink and cancellation source; nearly every method dereferences it without a
		/// null check.
		/// </summary>
		private TORVATRA.Driver.Workers.Interface.BackgroundOperation mOwner;

		private string mRootDirectory;

		private string mFileName;

		private TORVATRA.Driver.Common.SourceTypeEnum mSourceType;

		/// <summary>
		/// Kept in a field so OnAbort, running on the cancelling thread, can abort the pending
		/// index request; assignments to it go through lock(this).
		/// </summary>
		private WebRequest mWebRequest;

		/// <summary>
		/// Client used while GetDetails runs for a remote source; held so OnAbort can cancel it and
		/// disposed in GetDetails' finally.
		/// </summary>
		private TORVATRA.Driver.Common.TORVATRAWebClient mGetDetailsWebClient;

		/// <summary>
		/// Reader and stream opened by GetXmlReader for one type's detail XML and released by
		/// CloseXmlReader after each type.
		/// </summary>
		private XmlReader mFileReader;

		private Stream mFileStream;

		/// <summary>
		/// Archive name shown by OnCompressedFileProgress; ServiceCompressedFile resets it to empty
		/// in its finally.
		/// </summary>
		private string mServicedCompressedFileName = string.Empty;

		public TORVATRA.Driver.Workers.Interface.BackgroundOperation Owner
		{
			get
			{
				return this.mOwner;
			}
			protected set
			{
				this.mOwner = value;
			}
		}

		protected TORVATRA.Driver.Common.SourceTypeEnum SourceType
		{
			get
			{
				return this.mSourceType;
			}
			set
			{
				this.mSourceType = value;
			}
		}

		protected string FileName
		{
			get
			{
				return this.mFileName;
			}
			set
			{
				this.mFileName = value;
			}
		}

		/// <summary>
		/// The getter throws when no root was given. ListLocal, ListRemote and GetXmlReader read
		/// mRootDirectory directly in places and so bypass this check.
		/// </summary>
		protected string RootDirectory
		{
			get
			{
				if (string.IsNullOrEmpty(this.mRootDirectory))
				{
					throw new TORVATRA.Driver.Exceptions.SourceDriverStrategyException("mRootDirectory not set");
				}
				return this.mRootDirectory;
			}
			set
			{
				this.mRootDirectory = value;
			}
		}

		/// <summary>
		/// Allocates the slot arrays and both lock objects shared by every instance. It has to run
		/// before DownloadDecompressedFile, whose first step locks on these objects, and calling it
		/// again replaces them. Any download still running would then release its slot in the new
		/// array.
		/// </summary>
		public static void InitParallelDownload()
		{
			FolderDriverCommonStrategy.mDownloadThreadArray = new Task[DriverServiceSettings.MaxParallelDownloadConnections];
			FolderDriverCommonStrategy.mDownloadThreadStatusFreeFlags = new bool[DriverServiceSettings.MaxParallelDownloadConnections];
			FolderDriverCommonStrategy.mLockDownloadThreadStatusFreeFlagsObj = new object();
			FolderDriverCommonStrategy.mLockDownloadThreadExceptionStatusObj = new object();
		}

		/// <summary>
		/// Hooks the owner's Cancelling event so a cancel request aborts in-flight web work through
		/// Cancel. A null owner is accepted here, but later calls that use Owner then fail.
		/// </summary>
		public FolderDriverCommonStrategy(TORVATRA.Driver.Common.SourceTypeEnum sourceType, string rootDirectory, string fileName, TORVATRA.Driver.Workers.Interface.BackgroundOperation owner)
		{
			this.SourceType = sourceType;
			this.RootDirectory = rootDirectory;
			this.FileName = fileName;
			this.Owner = owner;
			if (owner != null)
			{
				owner.Cancelling += new EventHandler(this.OnOwnerCancelling);
			}
		}

		/// <summary>
		/// Installs each file of the list in order. NonReplaceable files are skipped with a status
		/// message. Install runs only when an InstallPath was set by a download, and ChangeDate
		/// runs only when a modification date is known. An empty list succeeds at once without
		/// reporting progress. On success, or when space runs out, the temporary download folder is
		/// deleted; cancellation instead rolls back through CancelInstall.
		/// </summary>
		public WorkerEndState Install(ReadOnlyCollection<IModelFile> elementList)
		{
			if (elementList == null)
			{
				throw new ArgumentNullException("elementList");
			}
			if (elementList.Count <= 0)
			{
				return WorkerEndState.Succeeded;
			}
			string @string = LanguageResources.GetString("AddingFile");
			this.Owner.ReportProgress(-1, @string);
			this.Owner.ReportProgress(0, elementList.Count);
			this.Owner.ReportProgress(0, string.Empty);
			// Name of the parent type of the most recent non-skipped file, given to CancelInstall
			// so only that type's files are rolled back. Example: for [A1, A2, B1, B2], a cancel
			// seen at B2 gives "B", so B's installed files are removed and A's stay.
			string text = string.Empty;
			string downloadTempPath = DriverServiceSettings.DownloadTempPath;
			foreach (TORVATRA.Driver.Interface.IModelFile current in elementList)
			{
				if (this.Owner.CancellationPending)
				{
					this.CancelInstall(elementList, text);
					return WorkerEndState.Cancelled;
				}
				// Skipped files only produce a status message on the install worker's monitor and
				// leave the loop's rollback type unchanged.
				if (current.DataModelState == DataModelStateEnum.NonReplaceable)
				{
					FolderDriverInstallWorker folderDriverInstallWorker = this.Owner as FolderDriverInstallWorker;
					string comment = string.Format("{0}. {1} ({2}{3}). {4}: {5}", new object[]
					{
						LanguageResources.GetString("InstallationSkipped"),
						LanguageResources.GetString("FileMarkedAsNoOverwrite"),
						Commons.DataModelsRootPath(current.Parent.Protocol),
						current.FileSource,
						LanguageResources.GetString("AssociatedMessage"),
						Commons.TryGetMessagesFromLanguageKey(current.CannotInstallMessage)
					});
					folderDriverInstallWorker.OperationStatusMonitor.AddMessage(folderDriverInstallWorker.CurrentOperation.OperationId, new ServiceMessage(comment));
				}
				else
				{
					this.Owner.ReportProgress(1, @string + Path.GetFileName(current.FileSource));
					if (current.Parent != null)
					{
						text = current.Parent.Name;
					}
					try
					{
						// An empty InstallPath means the file was never fetched, so there is
						// nothing to copy, but a known date is still applied below.
						if (!string.IsNullOrEmpty(current.InstallPath))
						{
							current.Install();
						}
						if (current.LastModified != DateTime.MinValue)
						{
							current.ChangeDate();
						}
					}
					catch (NotEnoughSpaceException)
					{
						// Read-only bits are cleared first because a recursive Directory.Delete
						// fails on read-only files. The exception is then rethrown for the caller.
						if (Directory.Exists(downloadTempPath))
						{
							DirectoryInfo directory = new DirectoryInfo(downloadTempPath);
							this.SetReadOnlyFalse(directory);
							Directory.Delete(downloadTempPath, true);
						}
						throw;
					}
					catch (DataModelPathRegistryNotFound)
					{
						TORVATRALog.Error(LanguageResources.GetString("RegistryEntryWithDataModelsPathIsMissing"));
						throw;
					}
				}
			}
			// Cleans up only after every file was handled; the cancel path deletes the same folder
			// through CancelInstall instead.
			if (Directory.Exists(downloadTempPath))
			{
				DirectoryInfo directory2 = new DirectoryInfo(downloadTempPath);
				this.SetReadOnlyFalse(directory2);
				Directory.Delete(downloadTempPath, true);
			}
			return WorkerEndState.Succeeded;
		}

		/// <summary>
		/// Depth-first walk that clears the read-only attribute on every file below the directory;
		/// directory attributes are left as they are.
		/// </summary>
		public void SetReadOnlyFalse(DirectoryInfo directory)
		{
			FileInfo[] files = directory.GetFiles();
			for (int i = 0; i < files.Length; i++)
			{
				FileInfo fileInfo = files[i];
				fileInfo.IsReadOnly = false;
			}
			DirectoryInfo[] directories = directory.GetDirectories();
			for (int i = 0; i < directories.Length; i++)
			{
				DirectoryInfo directory2 = directories[i];
				this.SetReadOnlyFalse(directory2);
			}
		}

		/// <summary>
		/// Ftp, Http and Https read the index over the network; every other source type, None
		/// included, is treated as a local folder or archive set.
		/// </summary>
		public void List(List<IElement> elementList, GroupContainer container, out string indexVersion, out string indexId, string validationSchema)
		{
			if (elementList == null)
			{
				throw new ArgumentNullException("elementList");
			}
			TORVATRA.Driver.Common.SourceTypeEnum sourceTypeEnum = this.mSourceType;
			if (sourceTypeEnum != TORVATRA.Driver.Common.SourceTypeEnum.Ftp && sourceTypeEnum != TORVATRA.Driver.Common.SourceTypeEnum.Http && sourceTypeEnum != TORVATRA.Driver.Common.SourceTypeEnum.Https)
			{
				this.ListLocal(elementList, container, out indexVersion, out indexId, validationSchema);
				return;
			}
			this.ListRemote(elementList, container, out indexVersion, out indexId, validationSchema);
		}

		/// <summary>
		/// Thin public entry to the overridable OnListVersions; the base version reports 0.
		/// </summary>
		public int ListVersion(List<IElement> elementList, int alreadyProcessed)
		{
			return this.OnListVersions(elementList, alreadyProcessed);
		}

		/// <summary>
		/// Reads an archive under RootDirectory in three steps: the descriptions XML into
		/// container, the comment file into userComment, then the index into elementList.
		/// Cancellation is checked between steps and leaves the later outputs at their empty
		/// defaults. The archive is opened without leaveOpen, so disposing it also closes
		/// fileStream.
		/// </summary>
		public void ReadDMA(List<IElement> elementList, string compressedFileName, out GroupContainer container, out string indexVersion, out string userComment)
		{
			indexVersion = string.Empty;
			userComment = string.Empty;
			container = null;
			FileStream fileStream = new FileStream(Path.Combine(this.RootDirectory, compressedFileName), FileMode.Open, FileAccess.Read);
			ZipArchive zipArchive = new ZipArchive(fileStream, ZipArchiveMode.Read, false);
			using (zipArchive)
			{
				if (this.Owner.CancellationPending)
				{
					return;
				}
				if (this.Owner.CancellationPending)
				{
					return;
				}
				// Entry names are paths relative to the archive root, matched through
				// ZipHelper.GetEntryInvariantPathSeparator.
				string text = Path.Combine(Commons.IndexPath, Commons.IndexFileName);
				string text2 = Path.Combine(Commons.IndexPath, Commons.GetDescriptionsFileName());
				string text3 = Path.Combine(Commons.IndexPath, Settings.Default.CommentFileName);
				if (ZipHelper.GetEntryInvariantPathSeparator(zipArchive, text2) != null)
				{
					using (MemoryStream memoryStream = new MemoryStream())
					{
						ZipHelper.GetEntryInvariantPathSeparator(zipArchive, text2).Open().CopyTo(memoryStream);
						memoryStream.Seek(0L, SeekOrigin.Begin);
						// A null container is logged only for the missing/wrong compulsory-field
						// and cannot-access error types. It stays null, and ReadList then builds
						// types without group data.
						container = DescriptionFileReader.GetGroupsFromXMLStream(memoryStream);
						if (container == null)
						{
							if (DescriptionFileReader.LastError == DescriptionReaderErrorType.MissingCompulsoryField || DescriptionFileReader.LastError == DescriptionReaderErrorType.WrongCompulsoryField)
							{
								TORVATRALog.Error(string.Format("{0}: {1}", text2, LanguageResources.GetString("DescriptionFileContainsWrongData")));
							}
							else if (DescriptionFileReader.LastError == DescriptionReaderErrorType.CannotAccessToFile)
							{
								TORVATRALog.Error(string.Format("{0}: {1}", LanguageResources.GetString("ApplicationUnableReadFile"), text2));
							}
						}
					}
				}
				if (this.Owner.CancellationPending)
				{
					return;
				}
				if (ZipHelper.GetEntryInvariantPathSeparator(zipArchive, text3) != null)
				{
					using (MemoryStream memoryStream2 = new MemoryStream())
					{
						ZipHelper.GetEntryInvariantPathSeparator(zipArchive, text3).Open().CopyTo(memoryStream2);
						memoryStream2.Seek(0L, SeekOrigin.Begin);
						using (TextReader textReader = new StreamReader(memoryStream2))
						{
							userComment = textReader.ReadToEnd();
						}
					}
				}
				if (!this.Owner.CancellationPending)
				{
					if (ZipHelper.GetEntryInvariantPathSeparator(zipArchive, text) != null)
					{
						using (MemoryStream memoryStream3 = new MemoryStream())
						{
							ZipHelper.GetEntryInvariantPathSeparator(zipArchive, text).Open().CopyTo(memoryStream3);
							memoryStream3.Seek(0L, SeekOrigin.Begin);
							// An incompatible index makes ReadList throw IndexVersionException;
							// catching it here hands the found version back to the caller instead,
							// with elementList left without the rejected types.
							try
							{
								this.ReadList(memoryStream3, elementList, container, out indexVersion);
							}
							catch (IndexVersionException ex)
							{
								indexVersion = ex.FoundVersion;
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Same outputs as ReadDMA, but it first notes which of the three entries exist. The
		/// comment and the index are read only when the lookup for the descriptions path finds an
		/// entry, so an archive without descriptions yields empty outputs and an untouched list.
		/// </summary>
		public void ReadCDM(List<IElement> elementList, string compressedFileName, out GroupContainer container, out string indexVersion, out string userComment)
		{
			string path = string.Empty;
			indexVersion = string.Empty;
			userComment = string.Empty;
			container = null;
			FileStream fileStream = new FileStream(Path.Combine(this.RootDirectory, compressedFileName), FileMode.Open, FileAccess.Read);
			ZipArchive zipArchive = new ZipArchive(fileStream, ZipArchiveMode.Read, false);
			using (zipArchive)
			{
				if (this.Owner.CancellationPending)
				{
					return;
				}
				if (this.Owner.CancellationPending)
				{
					return;
				}
				// Each stays empty unless the matching entry exists in the archive.
				string path2 = string.Empty;
				string path3 = string.Empty;
				string path4 = string.Empty;
				string path5 = Commons.IndexPath;
				path = Path.Combine(path5, Commons.IndexFileName);
				if (ZipHelper.GetEntryInvariantPathSeparator(zipArchive, path) != null)
				{
					path2 = path;
				}
				path = Path.Combine(path5, Commons.GetDescriptionsFileName());
				if (ZipHelper.GetEntryInvariantPathSeparator(zipArchive, path) != null)
				{
					path3 = path;
				}
				path = Path.Combine(path5, Settings.Default.CommentFileName);
				if (ZipHelper.GetEntryInvariantPathSeparator(zipArchive, path) != null)
				{
					path4 = path;
				}
				if (ZipHelper.GetEntryInvariantPathSeparator(zipArchive, path3) != null)
				{
					if (this.Owner.CancellationPending)
					{
						return;
					}
					using (MemoryStream memoryStream = new MemoryStream())
					{
						ZipHelper.GetEntryInvariantPathSeparator(zipArchive, path3).Open().CopyTo(memoryStream);
						memoryStream.Seek(0L, SeekOrigin.Begin);
						container = DescriptionFileReader.GetGroupsFromXMLStream(memoryStream);
						if (container == null)
						{
							if (DescriptionFileReader.LastError == DescriptionReaderErrorType.MissingCompulsoryField || DescriptionFileReader.LastError == DescriptionReaderErrorType.WrongCompulsoryField)
							{
								TORVATRALog.Error(string.Format("{0}: {1}", path3, LanguageResources.GetString("DescriptionFileContainsWrongData")));
							}
							else if (DescriptionFileReader.LastError == DescriptionReaderErrorType.CannotAccessToFile)
							{
								TORVATRALog.Error(string.Format("{0}: {1}", LanguageResources.GetString("ApplicationUnableReadFile"), path3));
							}
						}
					}
					if (this.Owner.CancellationPending)
					{
						return;
					}
					if (ZipHelper.GetEntryInvariantPathSeparator(zipArchive, path4) != null)
					{
						using (MemoryStream memoryStream2 = new MemoryStream())
						{
							ZipHelper.GetEntryInvariantPathSeparator(zipArchive, path4).Open().CopyTo(memoryStream2);
							memoryStream2.Seek(0L, SeekOrigin.Begin);
							using (TextReader textReader = new StreamReader(memoryStream2))
							{
								userComment = textReader.ReadToEnd();
							}
						}
					}
					if (!this.Owner.CancellationPending)
					{
						if (ZipHelper.GetEntryInvariantPathSeparator(zipArchive, path2) != null)
						{
							using (MemoryStream memoryStream3 = new MemoryStream())
							{
								ZipHelper.GetEntryInvariantPathSeparator(zipArchive, path2).Open().CopyTo(memoryStream3);
								memoryStream3.Seek(0L, SeekOrigin.Begin);
								try
								{
									this.ReadList(memoryStream3, elementList, container, out indexVersion);
								}
								catch (IndexVersionException ex)
								{
									indexVersion = ex.FoundVersion;
								}
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Called from the owner's Cancelling event, possibly on another thread; failures while
		/// aborting are only logged at debug level so cancellation itself never throws.
		/// </summary>
		public void Cancel()
		{
			try
			{
				this.OnAbort();
			}
			catch (Exception ex)
			{
				TORVATRALog.Debug(ex.ToString());
			}
		}

		/// <summary>
		/// Override point for version listing; the return value is passed straight back by
		/// ListVersion.
		/// </summary>
		protected virtual int OnListVersions(List<IElement> elementList, int alreadyProcessed)
		{
			return 0;
		}

		/// <summary>
		/// Check, lock, re-check: the fields may be cleared under lock(this) by NullWebRequest or
		/// GetDetails between the first test and the call. Aborting the request makes the index
		/// read in ListRemote fail instead of waiting, and CancelAsync stops the GetDetails client.
		/// </summary>
		protected virtual void OnAbort()
		{
			if (this.mWebRequest != null)
			{
				lock (this)
				{
					try
					{
						if (this.mWebRequest != null)
						{
							this.mWebRequest.Abort();
						}
					}
					catch (Exception ex)
					{
						TORVATRALog.Debug(ex.ToString());
					}
				}
			}
			if (this.mGetDetailsWebClient != null)
			{
				lock (this)
				{
					try
					{
						if (this.mGetDetailsWebClient != null)
						{
							this.mGetDetailsWebClient.CancelAsync();
						}
					}
					catch (Exception ex2)
					{
						TORVATRALog.Debug(ex2.ToString());
					}
				}
			}
		}

		/// <summary>
		/// Factory keyed by the XML element name of a file entry. Returning null makes
		/// GetDetailsFromXMLFile skip that entry.
		/// </summary>
		protected virtual TORVATRA.Driver.Interface.IModelFile CreateNewFile(string fileType)
		{
			return null;
		}

		protected virtual bool IsModelFileRelated(TORVATRA.Driver.Interface.IModelFile file)
		{
			return this.IsModelFileRelated(file, false);
		}

		/// <summary>
		/// A file takes part in a download only when it exists, is selected and passes the language
		/// filter, with isInstallAllLanguage widening that filter.
		/// </summary>
		protected virtual bool IsModelFileRelated(TORVATRA.Driver.Interface.IModelFile file, bool isInstallAllLanguage)
		{
			return file != null && file.Selected && SelectLanguages.IsRelated(file, isInstallAllLanguage);
		}

		/// <summary>
		/// Reads detail XML for every type of the given protocol, in list order. Remote sources
		/// first get a fresh client and a per-protocol temporary folder that the downloaded XML
		/// files are written to. I/O and XML failures are rewrapped as DeserializationException.
		/// The finally block disposes the client under the same lock OnAbort takes, so a cancel
		/// cannot touch it mid-dispose.
		/// </summary>
		protected void GetDetails(ReadOnlyCollection<IElement> typeList, string protocol)
		{
			lock (this)
			{
				// Clearing first means local sources pass a null client, which GetXmlReader's
				// local branches never use.
				this.mGetDetailsWebClient = null;
			}
			try
			{
				if (this.SourceType == TORVATRA.Driver.Common.SourceTypeEnum.Ftp || this.SourceType == TORVATRA.Driver.Common.SourceTypeEnum.Http || this.SourceType == TORVATRA.Driver.Common.SourceTypeEnum.Https)
				{
					lock (this)
					{
						this.mGetDetailsWebClient = TORVATRAAuth.GetTrustClient();
					}
					this.CreateXmlFilesFolder(protocol);
				}
				foreach (TORVATRA.Driver.Interface.IType type in typeList)
				{
					if (this.Owner.CancellationPending)
					{
						return;
					}
					// Protocol match is an ordinal, case-sensitive Equals; types of other
					// protocols are skipped without progress.
					if (type.Protocol.Equals(protocol))
					{
						this.Owner.ReportProgress(1, LanguageResources.GetString("GettingDetailsOf") + type.Name);
						this.GetDetailsFromXMLFile(type, this.mGetDetailsWebClient);
					}
				}
			}
			catch (IOException innerException)
			{
				throw new DeserializationException("File opening error", innerException);
			}
			catch (XmlException innerException2)
			{
				throw new DeserializationException("Reading XML error", innerException2);
			}
			finally
			{
				if (this.mGetDetailsWebClient != null)
				{
					lock (this)
					{
						if (this.mGetDetailsWebClient != null)
						{
							this.mGetDetailsWebClient.Dispose();
							this.mGetDetailsWebClient = null;
						}
					}
				}
			}
		}

		/// <summary>
		/// Picks the fetch method. Compressed sources without a FileName scan RootDirectory for
		/// archives, and compressed sources with one use that archive. Everything else fetches file
		/// by file. An empty list returns before the temporary folder is touched. Running out of
		/// space removes the whole temporary folder before rethrowing.
		/// </summary>
		protected void Download(List<TORVATRA.Driver.Interface.IModelFile> elementList, bool compressed, string protocolPath, bool isInstallAllLanguage)
		{
			if (elementList == null)
			{
				throw new ArgumentNullException("elementList");
			}
			if (elementList.Count == 0)
			{
				return;
			}
			string downloadTempPath = DriverServiceSettings.DownloadTempPath;
			try
			{
				if (compressed)
				{
					if (string.IsNullOrEmpty(this.FileName))
					{
						this.DownloadCompressedFile(elementList, downloadTempPath, protocolPath, isInstallAllLanguage);
					}
					else
					{
						this.DownloadSelectCompressedFile(elementList, this.FileName, downloadTempPath, protocolPath, isInstallAllLanguage);
					}
				}
				else
				{
					this.DownloadDecompressedFile(elementList, downloadTempPath, isInstallAllLanguage);
				}
			}
			catch (NotEnoughSpaceException)
			{
				IOServices.DeleteDirectory(downloadTempPath);
				throw;
			}
		}

		/// <summary>
		/// Rolls back an interrupted Install. Every file is deselected. Files whose parent name
		/// equals restoreType lose their installed copy (rooted InstallPath only) and are marked
		/// not installed. Their directories are collected for empty-directory cleanup, and finally
		/// the temporary download folder is deleted. An empty restoreType deselects only.
		/// </summary>
		private void CancelInstall(ReadOnlyCollection<IModelFile> elementList, string restoreType)
		{
			this.Owner.ReportProgress(-1, LanguageResources.GetString("CancelingOperation"));
			IEnumerator<IModelFile> enumerator = elementList.GetEnumerator();
			while (enumerator.MoveNext())
			{
				TORVATRA.Driver.Interface.IModelFile current = enumerator.Current;
				current.Selected = false;
			}
			List<string> list = new List<string>();
			if (!string.IsNullOrEmpty(restoreType))
			{
				IEnumerator<IModelFile> enumerator2 = elementList.GetEnumerator();
				while (enumerator2.MoveNext())
				{
					TORVATRA.Driver.Interface.IModelFile current2 = enumerator2.Current;
					if (current2.Parent != null && !string.IsNullOrEmpty(current2.Parent.Name) && current2.Parent.Name.Equals(restoreType))
					{
						if (!string.IsNullOrEmpty(current2.InstallPath) && Path.IsPathRooted(current2.InstallPath))
						{
							string directoryName = Path.GetDirectoryName(current2.InstallPath);
							// A directory is collected once and never for CourierRDF,
							// ModbusASettingsFile, or IEC103 files other than IEC103ICD. The file
							// itself is still deleted for those types.
							if (!list.Contains(directoryName) && !(current2 is CourierRDF))
							{
								if (!(current2 is AbstractIEC103File) || current2 is IEC103ICD)
								{
									if (!(current2 is ModbusASettingsFile))
									{
										list.Add(directoryName);
									}
								}
							}
							if (File.Exists(current2.InstallPath))
							{
								IOServices.DeleteFile(current2.InstallPath);
							}
						}
						current2.IsInstall = false;
					}
				}
			}
			IOServices.DeleteEmptyDMDeviceDirectories(list);
			IOServices.DeleteDirectory(DriverServiceSettings.DownloadTempPath);
		}

		private void OnOwnerCancelling(object sender, EventArgs e)
		{
			this.Cancel();
		}

		/// <summary>
		/// Per-batch reset, unlike the static InitParallelDownload which allocates: every slot is
		/// marked free and the previous batch's exception is forgotten, so a stale error is not
		/// rethrown.
		/// </summary>
		private void InitParalelDownload()
		{
			lock (FolderDriverCommonStrategy.mLockDownloadThreadStatusFreeFlagsObj)
			{
				for (int i = 0; i < FolderDriverCommonStrategy.mDownloadThreadStatusFreeFlags.Length; i++)
				{
					FolderDriverCommonStrategy.mDownloadThreadStatusFreeFlags[i] = true;
				}
			}
			lock (FolderDriverCommonStrategy.mLockDownloadThreadExceptionStatusObj)
			{
				FolderDriverCommonStrategy.mLastDownloadThreadException = null;
			}
		}

		/// <summary>
		/// Cleared under lock(this) so a later OnAbort does not call Abort on a request whose
		/// response has already been handled.
		/// </summary>
		private void NullWebRequest()
		{
			if (this.mWebRequest == null)
			{
				return;
			}
			lock (this)
			{
				if (this.mWebRequest != null)
				{
					this.mWebRequest = null;
				}
			}
		}

		/// <summary>
		/// Prefers a plain index file at RootDirectory/IndexPath/IndexFileName. Without it, every
		/// .scdm archive is read, or every .sdma archive when there is no .scdm, and all their
		/// types are appended to the same list. indexVersion and indexId end up as the values of
		/// the last archive read. With neither index nor archives, the list and outputs stay empty.
		/// </summary>
		private void ListLocal(List<IElement> elementList, GroupContainer container, out string indexVersion, out string indexId, string validationSchema)
		{
			string text = Path.Combine(this.mRootDirectory, Commons.IndexPath);
			text = Path.Combine(text, Commons.IndexFileName);
			indexId = string.Empty;
			indexVersion = string.Empty;
			if (File.Exists(text))
			{
				this.Owner.ReportProgress(0, LanguageResources.GetString("LoadingIndexFile"));
				FileStream fileStream = null;
				try
				{
					fileStream = new FileStream(text, FileMode.Open, FileAccess.Read);
					this.ReadList(fileStream, elementList, container, out indexVersion, out indexId);
				}
				catch (IOException innerException)
				{
					throw new DeserializationException("File opening error", innerException);
				}
				finally
				{
					if (fileStream != null)
					{
						fileStream.Dispose();
						fileStream = null;
					}
				}
				return;
			}
			// Only the first non-empty pattern is used; .sdma archives are ignored whenever any
			// .scdm exists.
			string[] array = Directory.GetFiles(this.RootDirectory, "*.scdm");
			if (array == null || array.Length == 0)
			{
				array = Directory.GetFiles(this.RootDirectory, "*.sdma");
			}
			if (array != null && array.Length != 0)
			{
				for (int i = 0; i < array.Length; i++)
				{
					string text2 = array[i];
					// Cancelling clears the whole list, including types already read from earlier
					// archives.
					if (this.Owner.CancellationPending)
					{
						if (elementList != null)
						{
							elementList.Clear();
						}
						return;
					}
					this.Owner.ReportProgress(1, string.Format(LanguageResources.GetString("OpenningCompressedFile") + " {0}", text2));
					FileStream fileStream2 = new FileStream(text2, FileMode.Open, FileAccess.Read);
					ZipArchive zipArchive = new ZipArchive(fileStream2);
					using (zipArchive)
					{
						string text3 = Path.Combine(Commons.IndexPath, Commons.IndexFileName);
						if (ZipHelper.GetEntryInvariantPathSeparator(zipArchive, text3) == null)
						{
							// The exception carries the plain index path built above, not the
							// entry path that was missing from the archive.
							throw new IndexNotFoundException(text);
						}
						using (MemoryStream memoryStream = new MemoryStream())
						{
							ZipHelper.GetEntryInvariantPathSeparator(zipArchive, text3).Open().CopyTo(memoryStream);
							memoryStream.Seek(0L, SeekOrigin.Begin);
							this.ReadList(memoryStream, elementList, container, out indexVersion, out indexId);
						}
					}
				}
			}
		}

		/// <summary>
		/// Fetches the index from RootDirectory/IndexPath/IndexFileName over FTP or HTTP(S) and
		/// parses it with ReadList. The request is stored so OnAbort can cut it off. A null request
		/// or response returns with empty outputs. The finally block closes the stream and response
		/// and clears the stored request even when parsing throws.
		/// </summary>
		private void ListRemote(List<IElement> elementList, GroupContainer container, out string indexVersion, out string indexId, string validationSchema)
		{
			UriBuilder uriBuilder = new UriBuilder(this.mRootDirectory);
			uriBuilder.Path = Path.Combine(uriBuilder.Path, Commons.IndexPath);
			uriBuilder.Path = Path.Combine(uriBuilder.Path, Commons.IndexFileName);
			indexId = string.Empty;
			indexVersion = string.Empty;
			Stream stream = null;
			WebResponse webResponse = null;
			this.Owner.ReportProgress(0, LanguageResources.GetString("LoadingIndexFile"));
			try
			{
				lock (this)
				{
					this.mWebRequest = FtpHttpStream.GetWebRequest(uriBuilder.Uri);
				}
				try
				{
					if (this.mWebRequest != null)
					{
						webResponse = FtpHttpStream.GetWebResponse(this.mWebRequest);
					}
					if (webResponse == null)
					{
						return;
					}
				}
				catch (WebException ex)
				{
					// When HandleWebException returns true the whole listing is retried by a
					// recursive call; a login failure becomes UserCannotLogInException and any
					// other web error is rethrown.
					if (FtpHttpStream.HandleWebException(ex, uriBuilder.Path))
					{
						this.ListRemote(elementList, container, out indexVersion, out indexId, validationSchema);
						return;
					}
					if (FtpHttpStream.UserCannotLogin(ex))
					{
						throw new UserCannotLogInException();
					}
					throw ex;
				}
				catch (Exception ex2)
				{
					// Any other failure is only logged; the response stays null, so the code below
					// then throws a plain WebException.
					TORVATRALog.Debug(ex2.ToString());
				}
				if (webResponse != null)
				{
					stream = webResponse.GetResponseStream();
				}
				if (stream != null)
				{
					this.ReadList(stream, elementList, container, out indexVersion, out indexId);
				}
				else
				{
					throw new WebException();
				}
			}
			catch (WebException)
			{
				throw;
			}
			catch (IOException innerException)
			{
				throw new DeserializationException("File opening error", innerException);
			}
			finally
			{
				try
				{
					if (stream != null)
					{
						stream.Close();
						stream.Dispose();
						stream = null;
					}
				}
				catch (Exception ex3)
				{
					TORVATRALog.Debug(ex3.ToString());
				}
				try
				{
					if (webResponse != null)
					{
						webResponse.Close();
						webResponse = null;
					}
				}
				catch (Exception ex4)
				{
					TORVATRALog.Debug(ex4.ToString());
				}
				this.NullWebRequest();
			}
		}

		/// <summary>
		/// Parses an index XML into DeviceType elements with their languages. The two Read calls
		/// step past the first node, normally the declaration, to the root element whose Version
		/// and Id attributes are returned. It stops before adding anything when the Id equals the
		/// last remote result's IndexId, or when a list worker that requires a version check gets
		/// an index older than the fixed version string. It throws IndexVersionException when
		/// CheckIndexVersion is on and the version is neither compatible nor equal to the running
		/// assembly's version.
		/// </summary>
		private void ReadList(Stream inputStream, List<TORVATRA.Driver.Interface.IElement> elementList, GroupContainer container, out string indexVersion, out string indexId)
		{
			XmlReader xmlReader = null;
			try
			{
				XmlReaderSettings settings = new XmlReaderSettings
				{
					IgnoreWhitespace = true
				};
				xmlReader = XmlReader.Create(inputStream, settings);
				this.Owner.ReportProgress(1, string.Format("{0}...", LanguageResources.GetString("ReadingIndex")));
				xmlReader.Read();
				xmlReader.Read();
				// Full four-part assembly version, compared by plain string equality with the
				// index version.
				string assemblyVersion = Assembly.GetExecutingAssembly().GetName().Version.ToString();
				indexVersion = xmlReader.GetAttribute("Version");
				indexId = xmlReader.GetAttribute("Id");
				if (!string.IsNullOrEmpty(indexId) && TORVATRA.Driver.Drivers.DriverWrapper.LatestRemoteOperationResult != null && indexId == TORVATRA.Driver.Drivers.DriverWrapper.LatestRemoteOperationResult.IndexId)
				{
					return;
				}
				if (this.Owner is FolderDriverListWorker && (this.Owner as FolderDriverListWorker).IsCheckingVersionRequired && DataFacade.DataFacade.Instance.CheckIsVersionOlder(indexVersion, "5.1.0.0"))
				{
					return;
				}
				if (DriverServiceSettings.CheckIndexVersion && !Commons.IsIndexVersionCompatible(indexVersion) && !assemblyVersion.Equals(indexVersion))
				{
					// Both the reader and the caller's stream are closed before throwing, so the
					// caller cannot read further from inputStream.
					xmlReader.Close();
					inputStream.Close();
					throw new IndexVersionException("User index error", assemblyVersion, indexVersion);
				}
				string name = string.Empty;
				string protocol = string.Empty;
				string suppliers = string.Empty;
				TORVATRA.Driver.Interface.IType type = null;
				while (xmlReader.Read())
				{
					// Cancelling clears every element already in the list, not only those added by
					// this call.
					if (this.Owner.CancellationPending)
					{
						xmlReader.Close();
						inputStream.Close();
						elementList.Clear();
						return;
					}
					if (xmlReader.NodeType.Equals(XmlNodeType.Element) && xmlReader.Name.Equals("Type", StringComparison.InvariantCultureIgnoreCase))
					{
						protocol = xmlReader.GetAttribute("Protocol");
						suppliers = xmlReader.GetAttribute("Suppliers");
						name = xmlReader.GetAttribute("Name");
						this.Owner.ReportProgress(-1, string.Format("{0} {1}", LanguageResources.GetString("Reading"), name));
						// The group is attached only when a descriptions container was read; the
						// type is added to the list before its languages are parsed.
						type = new DeviceType(name, protocol)
						{
							Suppliers = suppliers
						};
						if (container != null)
						{
							type.GetGroup(container);
						}
						elementList.Add(type);
						xmlReader.ReadStartElement();
						// Consumes the lang elements that follow the Type start tag. A repeated
						// language name keeps the first entry. Example: lang en Size=10 then lang
						// en Size=20 leaves one language en of size 10.
						while (xmlReader.NodeType == XmlNodeType.Element && xmlReader.Name.Equals("lang", StringComparison.InvariantCultureIgnoreCase))
						{
							if (this.Owner.CancellationPending)
							{
								xmlReader.Close();
								inputStream.Close();
								elementList.Clear();
								return;
							}
							string attribute = xmlReader.GetAttribute("Name");
							// A missing or non-numeric Size throws FormatException, which is not
							// rewrapped because only XmlException is caught below.
							long num = long.Parse(xmlReader.GetAttribute("Size"));
							TORVATRA.Driver.Interface.ILanguage iLanguage = type.AvalibleLanguages.Find(Predicates.HasAvalibleLanguage(attribute));
							if (iLanguage == null)
							{
								iLanguage = new Language(attribute, num);
								type.AvalibleLanguages.Add(iLanguage);
							}
							xmlReader.ReadStartElement();
						}
					}
				}
			}
			catch (XmlException innerException)
			{
				throw new DeserializationException("Reading XML error", innerException);
			}
			finally
			{
				// The reader is closed here unless a cancel or version branch already closed it.
				if (xmlReader != null && xmlReader.ReadState != ReadState.Closed)
				{
					xmlReader.Close();
					xmlReader = null;
				}
			}
		}

		/// <summary>
		/// For callers that do not need the index Id.
		/// </summary>
		private void ReadList(Stream inputStream, List<TORVATRA.Driver.Interface.IElement> elementList, GroupContainer container, out string indexVersion)
		{
			string indexId;
			this.ReadList(inputStream, elementList, container, out indexVersion, out indexId);
		}

		/// <summary>
		/// Remote sources start one task per related file in a free slot, waiting in 100 ms steps
		/// for a slot. Local sources copy each file synchronously. After the loop it waits for
		/// every slot to be free and rethrows the first task failure. On cancel, it waits for
		/// running remote tasks, deletes the temporary folder and clears the caller's list.
		/// </summary>
		private void DownloadDecompressedFile(List<TORVATRA.Driver.Interface.IModelFile> elementList, string downloadDir, bool isInstallAllLanguage)
		{
			if (this.mSourceType == TORVATRA.Driver.Common.SourceTypeEnum.None)
			{
				throw new InvalidOperationException("Source must be set !");
			}
			this.InitParalelDownload();
			IEnumerator<IModelFile> enumerator = elementList.AsReadOnly().GetEnumerator();
			while (enumerator.MoveNext())
			{
				TORVATRA.Driver.Interface.IModelFile modelFile = enumerator.Current;
				if (this.Owner.CancellationPending)
				{
					this.Owner.ReportProgress(-1, LanguageResources.GetString("CancelingOperation"));
					if (this.mSourceType == TORVATRA.Driver.Common.SourceTypeEnum.Ftp || this.mSourceType == TORVATRA.Driver.Common.SourceTypeEnum.Http || this.mSourceType == TORVATRA.Driver.Common.SourceTypeEnum.Https)
					{
						this.WaitUntilAllThreadsAreDone();
					}
					IOServices.DeleteDirectory(downloadDir);
					if (elementList != null)
					{
						elementList.Clear();
					}
					return;
				}
				// Files that are not selected or filtered out by language are skipped and keep
				// their current InstallPath.
				if (this.IsModelFileRelated(modelFile, isInstallAllLanguage))
				{
					if (this.mSourceType == TORVATRA.Driver.Common.SourceTypeEnum.Ftp || this.mSourceType == TORVATRA.Driver.Common.SourceTypeEnum.Http || this.mSourceType == TORVATRA.Driver.Common.SourceTypeEnum.Https)
					{
						// freeSlot and modelFile are declared per iteration, so each task's lambda
						// captures its own file and slot index.
						int freeSlot;
						do
						{
							freeSlot = -1;
							lock (FolderDriverCommonStrategy.mLockDownloadThreadStatusFreeFlagsObj)
							{
								for (int i = 0; i < FolderDriverCommonStrategy.mDownloadThreadStatusFreeFlags.Length; i++)
								{
									if (FolderDriverCommonStrategy.mDownloadThreadStatusFreeFlags[i])
									{
										freeSlot = i;
										FolderDriverCommonStrategy.mDownloadThreadStatusFreeFlags[i] = false;
										break;
									}
								}
							}
							// The sleep also runs after a slot was found, so starting each remote
							// download costs at least 100 ms.
							Thread.Sleep(100);
						}
						while (freeSlot == -1);
						FolderDriverCommonStrategy.mDownloadThreadArray[freeSlot] = new Task(delegate
						{
							this.DownloadDecompressedFileFromFtpHttp(new FolderDriverCommonStrategy.DownloadParams
							{
								modelFile = modelFile,
								temporaryPath = downloadDir,
								slotNumber = freeSlot
							});
						});
						// The continuation runs only when the task faults. That happens only for
						// exceptions DownloadDecompressedFileFromFtpHttp lets escape: connect
						// failures, login failures and lack of space.
						FolderDriverCommonStrategy.mDownloadThreadArray[freeSlot].ContinueWith(new Action<Task>(this.ExceptionHandler), TaskContinuationOptions.OnlyOnFaulted);
						FolderDriverCommonStrategy.mDownloadThreadArray[freeSlot].Start();
					}
					else
					{
						this.DownloadDecompressedFileFromComputer(modelFile, downloadDir);
					}
				}
			}
			// Also runs for local sources; all slots are still free there, so it just sleeps once
			// and returns.
			this.WaitUntilAllThreadsAreDone();
			if (FolderDriverCommonStrategy.mLastDownloadThreadException != null)
			{
				throw FolderDriverCommonStrategy.mLastDownloadThreadException;
			}
		}

		/// <summary>
		/// Task exceptions arrive wrapped in an AggregateException. Its first inner exception is
		/// stored, and only when no earlier task already stored one.
		/// </summary>
		private void ExceptionHandler(Task task)
		{
			Exception exception = (task.Exception != null) ? task.Exception.InnerException : null;
			if (exception != null)
			{
				lock (FolderDriverCommonStrategy.mLockDownloadThreadExceptionStatusObj)
				{
					if (FolderDriverCommonStrategy.mLastDownloadThreadException == null)
					{
						FolderDriverCommonStrategy.mLastDownloadThreadException = exception;
					}
				}
			}
		}

		/// <summary>
		/// Polls the slot flags once per second and returns when none is taken. Each call therefore
		/// lasts at least one second, even with no tasks.
		/// </summary>
		private void WaitUntilAllThreadsAreDone()
		{
			bool flag;
			do
			{
				flag = false;
				lock (FolderDriverCommonStrategy.mLockDownloadThreadStatusFreeFlagsObj)
				{
					for (int i = 0; i < FolderDriverCommonStrategy.mDownloadThreadStatusFreeFlags.Length; i++)
					{
						if (!FolderDriverCommonStrategy.mDownloadThreadStatusFreeFlags[i])
						{
							flag = true;
							break;
						}
					}
				}
				Thread.Sleep(1000);
			}
			while (flag);
		}

		/// <summary>
		/// Copies RootDirectory/FileSource to temporaryPath/FileSource, keeping the relative
		/// layout. An existing target is reused without copying. A missing source marks the file
		/// NotFound and posts a message when the owner is a download worker. A failed copy becomes
		/// NotEnoughSpaceException only when the space check says so; other errors are logged.
		/// InstallPath is set in every case that does not throw.
		/// </summary>
		private void DownloadDecompressedFileFromComputer(TORVATRA.Driver.Interface.IModelFile modelFile, string temporaryPath)
		{
			string path = Path.Combine(temporaryPath, modelFile.FileSource);
			string directoryName = Path.GetDirectoryName(path);
			string text = Path.Combine(this.RootDirectory, modelFile.FileSource);
			IOServices.CreateDirectory(directoryName);
			this.Owner.ReportProgress(1, LanguageResources.GetString("DownloadingFile") + Path.GetFileName(modelFile.FileSource));
			FolderDriverDownloadWorker folderDriverDownloadWorker = this.Owner as FolderDriverDownloadWorker;
			if (!File.Exists(path))
			{
				if (File.Exists(text))
				{
					try
					{
						File.Copy(text, path);
					}
					catch (IOException ex)
					{
						if (this.NotCopiedBecauseOfSpace(path, new FileInfo(text).Length))
						{
							TORVATRALog.Error(string.Format("{0} - {1} {2}: {3}", new object[]
							{
								LanguageResources.GetString("File"),
								Path.GetFileName(path),
								LanguageResources.GetString("DontDownloadBecause"),
								LanguageResources.GetString("NotEnoughtDiskSpace")
							}));
							throw new NotEnoughSpaceException();
						}
						TORVATRALog.Error(ex.Message);
						TORVATRALog.Debug(ex.ToString());
					}
					catch (Exception ex2)
					{
						TORVATRALog.Error(ex2.Message);
						TORVATRALog.Debug(ex2.ToString());
					}
				}
				else
				{
					string text2 = string.Format("{0} ({1})", LanguageResources.GetString("FileNotFoundOnSource"), text);
					TORVATRALog.Error(text2);
					if (folderDriverDownloadWorker != null)
					{
						folderDriverDownloadWorker.OperationStatusMonitor.AddMessage(folderDriverDownloadWorker.CurrentOperation.OperationId, new ServiceMessage(text2, ServiceMessageImportance.Normal));
					}
					modelFile.DataModelState = DataModelStateEnum.NotFound;
				}
			}
			modelFile.InstallPath = path;
		}

		/// <summary>
		/// When dest is absent, compares the drive's free space with size, taking the drive from
		/// dest's first character ('C' for C:\temp\a.xml). When a partial dest exists, it checks
		/// whether it is shorter than size. Example: a 500-byte source with a 200-byte dest gives
		/// true.
		/// </summary>
		private bool NotCopiedBecauseOfSpace(string dest, long size)
		{
			if (!File.Exists(dest))
			{
				DriveInfo driveInfo = new DriveInfo(dest[0].ToString());
				if (driveInfo.AvailableFreeSpace < size)
				{
					return true;
				}
			}
			return File.Exists(dest) && new FileInfo(dest).Length < size;
		}

		/// <summary>
		/// Body of one parallel download task. The URI is RootDirectory/FileSource, corrected by
		/// CheckAndCorrectFileName on every attempt. A WebException is retried until the failure
		/// count exceeds TryNumber, so TryNumber 2 allows 3 attempts. After a success the server's
		/// modification date is stored on the file. The slot is released and the client disposed in
		/// the finally block.
		/// </summary>
		private void DownloadDecompressedFileFromFtpHttp(object param)
		{
			FolderDriverCommonStrategy.DownloadParams downloadParams = param as FolderDriverCommonStrategy.DownloadParams;
			string path = Path.Combine(downloadParams.temporaryPath, downloadParams.modelFile.FileSource);
			string directoryName = Path.GetDirectoryName(path);
			string fileName = Path.GetFileName(path);
			TORVATRA.Driver.Common.TORVATRAWebClient trustClient = TORVATRAAuth.GetTrustClient();
			// Stays -1 until DownloadFile has fetched the bytes, so the disk-space check below
			// only runs when the size is known.
			long num = -1L;
			try
			{
				IOServices.CreateDirectory(directoryName);
				this.Owner.ReportProgress(1, LanguageResources.GetString("DownloadingFile") + fileName);
				// An already present file is not downloaded again, but InstallPath is still set at
				// the end.
				if (!File.Exists(path))
				{
					UriBuilder uriBuilder = new UriBuilder(Path.Combine(this.RootDirectory, downloadParams.modelFile.FileSource));
					int i = 0;
					while (true)
					{
						try
						{
							string text = this.CheckAndCorrectFileName(downloadParams.modelFile);
							if (!string.IsNullOrEmpty(text))
							{
								uriBuilder = new UriBuilder(text);
							}
							this.DownloadFile(downloadParams.modelFile, trustClient, uriBuilder.Uri, path, out num);
							this.UpdateLastModifiedDate(downloadParams.modelFile, uriBuilder.Uri);
							break;
						}
						catch (WebException ex)
						{
							TORVATRALog.Debug(ex.Message);
							i++;
							if (i > DriverServiceSettings.TryNumber)
							{
								throw;
							}
						}
					}
				}
			}
			catch (WebException expt)
			{
				// A true result retries the whole download recursively with the same slot. That
				// call frees the slot and sets InstallPath itself, and this frame then does both
				// again.
				if (FtpHttpStream.HandleWebException(expt, downloadParams.modelFile.FileSource))
				{
					this.DownloadDecompressedFileFromFtpHttp(downloadParams);
				}
				else
				{
					if (FtpHttpStream.UserCannotLogin(expt))
					{
						throw new UserCannotLogInException();
					}
					// Connect failures escape the task and fault it, which stops the batch through
					// ExceptionHandler; timeouts and other statuses only produce messages and
					// return without setting InstallPath.
					if (expt.Status == WebExceptionStatus.ConnectFailure)
					{
						throw;
					}
					if (expt.Status != WebExceptionStatus.Timeout)
					{
						this.ShowLogMessage(downloadParams, expt);
					}
					else
					{
						FolderDriverDownloadWorker folderDriverDownloadWorker = this.Owner as FolderDriverDownloadWorker;
						if (folderDriverDownloadWorker != null)
						{
							string comment = string.Format("{0} '{1}' {2}: {3}. {4}. {5}.", new object[]
							{
								LanguageResources.GetString("File"),
								Path.GetFileName(downloadParams.modelFile.FileSource),
								LanguageResources.GetString("DontDownloadBecause"),
								LanguageResources.GetString("TheOperationHasTimedOut"),
								LanguageResources.GetString("NumberOfAttemptsToDownloadFileExceeded"),
								string.Format(LanguageResources.GetString("PleaseTryToRaise"), LanguageResources.GetString("RetriesNumber"), LanguageResources.GetString("Options"))
							});
							folderDriverDownloadWorker.OperationStatusMonitor.AddMessage(folderDriverDownloadWorker.CurrentOperation.OperationId, new ServiceMessage(comment, ServiceMessageImportance.Normal));
						}
					}
					return;
				}
			}
			catch (IOException ex2)
			{
				// Only a known size larger than the drive's free space becomes
				// NotEnoughSpaceException; other I/O errors are logged and the method goes on to
				// set InstallPath.
				if (num > 0L)
				{
					DriveInfo driveInfo = new DriveInfo(path[0].ToString());
					if (num > driveInfo.AvailableFreeSpace)
					{
						TORVATRALog.Error(string.Format("{0} - {1} {2}: {3}", new object[]
						{
							LanguageResources.GetString("File"),
							Path.GetFileName(path),
							LanguageResources.GetString("DontDownloadBecause"),
							LanguageResources.GetString("NotEnoughtDiskSpace")
						}));
						throw new NotEnoughSpaceException();
					}
				}
				TORVATRALog.Error(ex2.Message);
				TORVATRALog.Debug(ex2.ToString());
			}
			catch (Exception ex3)
			{
				TORVATRALog.Error(ex3.Message);
				TORVATRALog.Debug(ex3.ToString());
			}
			finally
			{
				lock (FolderDriverCommonStrategy.mLockDownloadThreadStatusFreeFlagsObj)
				{
					FolderDriverCommonStrategy.mDownloadThreadStatusFreeFlags[downloadParams.slotNumber] = true;
				}
				trustClient.Dispose();
			}
			downloadParams.modelFile.InstallPath = path;
		}

		/// <summary>
		/// Turns a failed download into a status message on the download worker; other owners get
		/// nothing. FTP file-unavailable and HTTP 404 read as not found, HTTP 403 as forbidden, and
		/// other codes are quoted. Responses of either kind mark the file NotFound. An exception
		/// without a response only reports its message.
		/// </summary>
		private void ShowLogMessage(FolderDriverCommonStrategy.DownloadParams downloadParameters, WebException expt)
		{
			FolderDriverDownloadWorker folderDriverDownloadWorker = this.Owner as FolderDriverDownloadWorker;
			if (folderDriverDownloadWorker == null)
			{
				return;
			}
			if (expt.Response is FtpWebResponse)
			{
				FtpWebResponse ftpWebResponse = expt.Response as FtpWebResponse;
				string comment = string.Empty;
				if (ftpWebResponse.StatusCode == FtpStatusCode.ActionNotTakenFileUnavailable)
				{
					comment = string.Format("{0} - {1} {2}: {3}", new object[]
					{
						LanguageResources.GetString("File"),
						Path.GetFileName(downloadParameters.modelFile.FileSource),
						LanguageResources.GetString("DontDownloadBecause"),
						LanguageResources.GetString("DataModelsNotFoundFromRemoteServer")
					});
				}
				else
				{
					comment = string.Format("{0} - {1} {2}: {3} '{4}' ", new object[]
					{
						LanguageResources.GetString("File"),
						Path.GetFileName(downloadParameters.modelFile.FileSource),
						LanguageResources.GetString("DontDownloadBecause"),
						LanguageResources.GetString("ServerReturnedStatusCode"),
						ftpWebResponse.StatusCode.ToString()
					});
				}
				folderDriverDownloadWorker.OperationStatusMonitor.AddMessage(folderDriverDownloadWorker.CurrentOperation.OperationId, new ServiceMessage(comment, ServiceMessageImportance.Normal));
				downloadParameters.modelFile.DataModelState = DataModelStateEnum.NotFound;
				return;
			}
			if (expt.Response is HttpWebResponse)
			{
				HttpWebResponse httpWebResponse = expt.Response as HttpWebResponse;
				string comment2 = string.Empty;
				if (httpWebResponse.StatusCode == HttpStatusCode.NotFound)
				{
					comment2 = string.Format("{0} - {1} {2}: {3}", new object[]
					{
						LanguageResources.GetString("File"),
						Path.GetFileName(downloadParameters.modelFile.FileSource),
						LanguageResources.GetString("DontDownloadBecause"),
						LanguageResources.GetString("DataModelsNotFoundFromRemoteServer")
					});
				}
				else if (httpWebResponse.StatusCode == HttpStatusCode.Forbidden)
				{
					comment2 = string.Format("{0} - {1} {2}: {3}", new object[]
					{
						LanguageResources.GetString("File"),
						Path.GetFileName(downloadParameters.modelFile.FileSource),
						LanguageResources.GetString("DontDownloadBecause"),
						LanguageResources.GetString("AccessToFileIsForbidden")
					});
				}
				else
				{
					comment2 = string.Format("{0} - {1} {2}: {3} '{4}' ", new object[]
					{
						LanguageResources.GetString("File"),
						Path.GetFileName(downloadParameters.modelFile.FileSource),
						LanguageResources.GetString("DontDownloadBecause"),
						LanguageResources.GetString("ServerReturnedStatusCode"),
						httpWebResponse.StatusCode.ToString()
					});
				}
				folderDriverDownloadWorker.OperationStatusMonitor.AddMessage(folderDriverDownloadWorker.CurrentOperation.OperationId, new ServiceMessage(comment2, ServiceMessageImportance.Normal));
				downloadParameters.modelFile.DataModelState = DataModelStateEnum.NotFound;
				return;
			}
			{
				string comment3 = string.Format("{0} - {1} {2}: {3}.", new object[]
				{
					LanguageResources.GetString("File"),
					Path.GetFileName(downloadParameters.modelFile.FileSource),
					LanguageResources.GetString("DontDownloadBecause"),
					expt.Message
				});
				folderDriverDownloadWorker.OperationStatusMonitor.AddMessage(folderDriverDownloadWorker.CurrentOperation.OperationId, new ServiceMessage(comment3, ServiceMessageImportance.Normal));
			}
		}

		/// <summary>
		/// Loads the whole file into memory before writing it. filesize is set before the file is
		/// created, so a disk-full IOException in the caller can compare it with free space.
		/// </summary>
		private void DownloadFile(TORVATRA.Driver.Interface.IModelFile modelFile, TORVATRA.Driver.Common.TORVATRAWebClient client, Uri uri, string filePath, out long filesize)
		{
			byte[] array = client.DownloadDataFromServer(uri);
			filesize = (long)array.Length;
			using (FileStream fileStream = File.Create(filePath))
			{
				fileStream.Write(array, 0, array.Length);
			}
			TORVATRALog.Debug(Path.GetFileName(filePath) + " file found and downloaded.");
		}

		/// <summary>
		/// Issues a second request for the date: MDTM over FTP, HEAD over HTTP. The value is
		/// converted to UTC and stored as both LastModified and ModificationDate, which lets
		/// Install call ChangeDate later. Other request types leave both dates unchanged.
		/// </summary>
		private void UpdateLastModifiedDate(TORVATRA.Driver.Interface.IModelFile modelFile, Uri uri)
		{
			WebRequest webRequest = FtpHttpStream.GetWebRequest(uri);
			if (webRequest is FtpWebRequest)
			{
				webRequest.Method = "MDTM";
				FtpWebResponse ftpWebResponse = (FtpWebResponse)FtpHttpStream.GetWebResponse(webRequest);
				modelFile.LastModified = ftpWebResponse.LastModified.ToUniversalTime();
				modelFile.ModificationDate = ftpWebResponse.LastModified.ToUniversalTime();
				ftpWebResponse.Close();
				return;
			}
			if (webRequest is HttpWebRequest)
			{
				webRequest.Method = "HEAD";
				HttpWebResponse httpWebResponse = (HttpWebResponse)FtpHttpStream.GetWebResponse(webRequest);
				modelFile.LastModified = httpWebResponse.LastModified.ToUniversalTime();
				modelFile.ModificationDate = httpWebResponse.LastModified.ToUniversalTime();
				httpWebResponse.Close();
			}
		}

		/// <summary>
		/// Over FTP, lists the file's directory and finds the name case-insensitively in the
		/// listing text. The same-length substring gives the server's spelling, which is written
		/// back into FileSource and returned as the full URL. Example: FileSource dir/Model.XML
		/// with model.xml in the listing becomes dir/model.xml. HTTP returns the combined path
		/// unchanged. A null or empty result makes the caller keep its own URI.
		/// </summary>
		private string CheckAndCorrectFileName(TORVATRA.Driver.Interface.IModelFile modelFile)
		{
			string fileName = Path.GetFileName(modelFile.FileSource);
			string directoryName = Path.GetDirectoryName(modelFile.FileSource);
			string text = Path.Combine(this.RootDirectory, directoryName);
			WebRequest webRequest = FtpHttpStream.GetWebRequest(new Uri(text));
			if (webRequest is FtpWebRequest)
			{
				webRequest.Method = "LIST";
				FtpWebResponse ftpWebResponse = (FtpWebResponse)FtpHttpStream.GetWebResponse(webRequest);
				Stream responseStream = ftpWebResponse.GetResponseStream();
				StreamReader streamReader = new StreamReader(responseStream);
				string text2 = streamReader.ReadToEnd();
				streamReader.Close();
				responseStream.Close();
				ftpWebResponse.Close();
				if (text2 == null)
				{
					return null;
				}
				int num = text2.IndexOf(fileName, StringComparison.InvariantCultureIgnoreCase);
				if (num < 0)
				{
					return null;
				}
				modelFile.FileSource = modelFile.FileSource.Replace(fileName, text2.Substring(num, fileName.Length));
				return Path.Combine(text, text2.Substring(num, fileName.Length));
			}
			else
			{
				if (webRequest is HttpWebRequest)
				{
					return Path.Combine(text, fileName);
				}
				return string.Empty;
			}
		}

		/// <summary>
		/// Fills a type's model files from its detail XML, only when the type has none yet, so a
		/// second call does nothing. The root element is the type name without spaces. Each child
		/// element's name picks the file kind for CreateNewFile, its first child is Path, and the
		/// file reads the rest of its own XML. Afterwards Suppliers is rebuilt from the distinct
		/// supplier names of the files.
		/// </summary>
		private void GetDetailsFromXMLFile(TORVATRA.Driver.Interface.IType type, TORVATRA.Driver.Common.TORVATRAWebClient client)
		{
			XmlReader xmlReader = null;
			try
			{
				if (type.ModelFiles == null || type.ModelFiles.Count == 0)
				{
					xmlReader = this.GetXmlReader(type, client);
					if (this.Owner.CancellationPending)
					{
						return;
					}
					if (xmlReader == null)
					{
						throw new NullReferenceException("File reader must be set !");
					}
					xmlReader.ReadStartElement(type.Name.Replace(" ", string.Empty));
					// The list is known to be empty here; clearing it means the Find below only
					// matches a Path repeated earlier in this same XML, and such a repeat reuses
					// the first file.
					type.ModelFiles.Clear();
					while (xmlReader.NodeType == XmlNodeType.Element)
					{
						if (this.Owner.CancellationPending)
						{
							return;
						}
						string text = xmlReader.Name;
						xmlReader.ReadStartElement();
						string text2 = xmlReader.ReadElementString("Path");
						TORVATRA.Driver.Interface.IModelFile modelFile = type.ModelFiles.Find(Predicates.ModelFileHasName(text2));
						if (modelFile == null)
						{
							modelFile = this.CreateNewFile(text);
							if (modelFile != null)
							{
								modelFile.FileSource = text2;
								modelFile.SupplierName = TORVATRA.Driver.Common.Supplier.GetSupplierNameFromRelativeFilePath(text2);
								modelFile.ReadXml(xmlReader);
								modelFile.Selected = true;
								modelFile.Parent = type;
								type.ModelFiles.Add(modelFile);
								TORVATRA.Driver.Interface.ILanguage languageByName = type.GetLanguageByName(modelFile.Language);
								// The file joins its language's list once, keyed by Path; a file
								// whose language is not on the type is still added to the type.
								if (languageByName != null && !languageByName.ModelFiles.Exists(Predicates.ModelFileHasName(text2)))
								{
									languageByName.ModelFiles.Add(modelFile);
								}
							}
						}
						if (modelFile != null)
						{
							TORVATRA.Driver.Interface.ILanguage languageByName = type.GetLanguageByName(modelFile.Language);
							if (languageByName != null)
							{
								// Selection follows the language's selection; the true set above
								// only stays when the type has no matching language.
								modelFile.Selected = languageByName.Selected;
							}
						}
						// Skips any children the file's ReadXml left unread, so ReadEndElement
						// closes exactly this file element.
						while (xmlReader.NodeType != XmlNodeType.EndElement)
						{
							xmlReader.Skip();
						}
						xmlReader.ReadEndElement();
					}
					// Used as a set of distinct names. Example: suppliers A, B, A give keys A and
					// B, joined as "A, B, " and trimmed to "A, B". With no names, Suppliers
					// becomes null.
					Dictionary<string, int> dictionary = new Dictionary<string, int>();
					foreach (TORVATRA.Driver.Interface.IModelFile current in type.ModelFiles)
					{
						if (!string.IsNullOrEmpty(current.SupplierName))
						{
							dictionary[current.SupplierName] = 0;
						}
					}
					string text3 = string.Empty;
					foreach (string current2 in dictionary.Keys)
					{
						text3 = text3 + current2 + ", ";
					}
					type.Suppliers = (string.IsNullOrEmpty(text3) ? null : text3.Remove(text3.Length - 2));
				}
			}
			catch
			{
				throw;
			}
			finally
			{
				// Runs after every type, including cancel returns, so each type's reader and
				// stream are released before the next is opened.
				this.CloseXmlReader();
			}
		}

		/// <summary>
		/// Progress callback that re-reports the name of the archive being serviced; an
		/// InvalidOperationException from the owner is only logged.
		/// </summary>
		private void OnCompressedFileProgress(object sender, ProgressChangedEventArgs e)
		{
			try
			{
				this.Owner.ReportProgress(-1, LanguageResources.GetString("LoadingCompressedFile") + this.mServicedCompressedFileName);
			}
			catch (InvalidOperationException ex)
			{
				TORVATRALog.Debug(ex.ToString());
			}
		}

		/// <summary>
		/// Extracts the selected files of one archive into downloadDir. For each related file it
		/// creates the target folder, sets InstallPath and queues the archive-internal path. The
		/// archive is extracted every 30 queued paths and once more for the remainder. Example: 65
		/// files give extractions of 30, 30 and 5. On an I/O failure the temporary folder is
		/// deleted and the error is reported as a missing drive when DriverService.CheckPath says
		/// so.
		/// </summary>
		private void ServiceCompressedFile(List<TORVATRA.Driver.Interface.IModelFile> elementList, string archiveName, string downloadDir, string protocolPath, bool isInstallAllLanguage)
		{
			try
			{
				string @string = LanguageResources.GetString("ExtractingAndDownloadingFile");
				List<string> list = new List<string>();
				foreach (TORVATRA.Driver.Interface.IModelFile current in elementList.AsReadOnly())
				{
					if (this.Owner.CancellationPending)
					{
						// Deleting downloadDir and breaking also drops the queued remainder,
						// because the final extraction below is skipped while cancellation is
						// pending.
						this.Owner.ReportProgress(-1, LanguageResources.GetString("CancelingOperation"));
						IOServices.DeleteDirectory(downloadDir);
						break;
					}
					if (this.IsModelFileRelated(current, isInstallAllLanguage))
					{
						string filePath = this.GetFilePath(current, protocolPath);
						string text2 = Path.Combine(downloadDir, Path.GetDirectoryName(current.FileSource));
						IOServices.CreateDirectory(text2);
						string fileName = Path.GetFileName(current.FileSource);
						this.Owner.ReportProgress(1, @string + fileName);
						// InstallPath is set before the extraction for this file has actually
						// happened.
						current.InstallPath = Path.Combine(text2, fileName);
						list.Add(filePath);
						if (list.Count == 30)
						{
							SevenZipHelper.ExtractFiles(archiveName, downloadDir, list);
							list.Clear();
						}
					}
				}
				if (!this.Owner.CancellationPending && list.Count != 0)
				{
					SevenZipHelper.ExtractFiles(archiveName, downloadDir, list);
					list.Clear();
				}
			}
			catch (IOException)
			{
				string downloadTempPath = DriverServiceSettings.DownloadTempPath;
				if (Directory.Exists(downloadTempPath))
				{
					IOServices.DeleteDirectory(downloadTempPath);
				}
				// A CD-ROM path, or a path CheckPath does not report as a fixed drive, becomes
				// CDRomNotFoundException; otherwise the original I/O error is rethrown.
				if (DriverService.CheckPath(archiveName, DriveType.CDRom))
				{
					throw new CDRomNotFoundException(archiveName, DriveType.CDRom);
				}
				if (!DriverService.CheckPath(archiveName, DriveType.Fixed))
				{
					throw new CDRomNotFoundException(archiveName, DriveType.Fixed);
				}
				throw;
			}
			finally
			{
				this.mServicedCompressedFileName = string.Empty;
			}
		}

		/// <summary>
		/// Uses every .scdm archive in RootDirectory, else every .cdm, else every .sdma, and
		/// services each with the same list. With no archive at all nothing is extracted and no
		/// error is raised.
		/// </summary>
		private void DownloadCompressedFile(List<TORVATRA.Driver.Interface.IModelFile> elementList, string downloadDir, string protocolPath, bool isInstallAllLanguage)
		{
			string[] array = Directory.GetFiles(this.RootDirectory, "*.scdm");
			if (array == null || array.Length == 0)
			{
				array = Directory.GetFiles(this.RootDirectory, "*.cdm");
			}
			if (array == null || array.Length == 0)
			{
				array = Directory.GetFiles(this.RootDirectory, "*.sdma");
			}
			if (array != null && array.Length != 0)
			{
				for (int i = 0; i < array.Length; i++)
				{
					string archiveName = array[i];
					if (this.Owner.CancellationPending)
					{
						if (elementList != null)
						{
							elementList.Clear();
						}
						return;
					}
					this.ServiceCompressedFile(elementList, archiveName, downloadDir, protocolPath, isInstallAllLanguage);
				}
			}
		}

		/// <summary>
		/// The named archive is passed on as given, not combined with RootDirectory.
		/// </summary>
		private void DownloadSelectCompressedFile(List<TORVATRA.Driver.Interface.IModelFile> elementlist, string compressedFilename, string downloadDir, string protocolPath, bool isInstallAllLanguage)
		{
			this.ServiceCompressedFile(elementlist, compressedFilename, downloadDir, protocolPath, isInstallAllLanguage);
		}

		/// <summary>
		/// Forwards progress from another worker as an empty step on the owner, turning on
		/// WorkerReportsProgress first; any failure is only logged.
		/// </summary>
		private void OnAnyWorkerProgressChange(object sender, ProgressChangedEventArgs e)
		{
			if (this.mOwner != null)
			{
				try
				{
					this.mOwner.WorkerReportsProgress = true;
					this.mOwner.ReportProgress(1, string.Empty);
				}
				catch (Exception ex)
				{
					TORVATRALog.Debug(ex.ToString());
				}
			}
		}

		/// <summary>
		/// The reader field keeps its closed instance until GetXmlReader assigns a new one; the
		/// stream field is cleared.
		/// </summary>
		private void CloseXmlReader()
		{
			if (this.mFileReader != null)
			{
				this.mFileReader.Close();
			}
			if (this.mFileStream != null)
			{
				this.mFileStream.Dispose();
				this.mFileStream = null;
			}
		}

		/// <summary>
		/// Opens the detail XML for one type from one of three sources. The first is the archive
		/// named by FileName when it ends in sdma or dma. The second is a remote root, where the
		/// file is downloaded to temp/protocol/name.xml first. The third is the local
		/// IndexPath/protocol/name.xml. The reader is stored in mFileReader so CloseXmlReader can
		/// release it.
		/// </summary>
		private XmlReader GetXmlReader(TORVATRA.Driver.Interface.IType type, TORVATRA.Driver.Common.TORVATRAWebClient client)
		{
			XmlReaderSettings xmlReaderSettings = new XmlReaderSettings();
			xmlReaderSettings.IgnoreWhitespace = true;
			if (!string.IsNullOrEmpty(this.FileName) && (this.FileName.EndsWith("sdma", StringComparison.InvariantCultureIgnoreCase) || this.FileName.EndsWith("dma", StringComparison.InvariantCultureIgnoreCase)))
			{
				this.mFileReader = this.GetFileWithCompressFile(this.FileName, type, xmlReaderSettings);
			}
			else if (this.mSourceType == TORVATRA.Driver.Common.SourceTypeEnum.Ftp || this.mSourceType == TORVATRA.Driver.Common.SourceTypeEnum.Http || this.mSourceType == TORVATRA.Driver.Common.SourceTypeEnum.Https)
			{
				UriBuilder uriBuilder = new UriBuilder(this.mRootDirectory);
				uriBuilder.Path = Path.Combine(uriBuilder.Path, Commons.IndexPath);
				uriBuilder.Path = Path.Combine(uriBuilder.Path, type.Protocol);
				uriBuilder.Path = Path.Combine(uriBuilder.Path, type.Name + ".xml");
				string text2 = this.PathToFile(type.Name + ".xml", type.Protocol);
				string directoryName = Path.GetDirectoryName(text2);
				if (!Directory.Exists(directoryName))
				{
					Directory.CreateDirectory(directoryName);
				}
				try
				{
					byte[] array = client.DownloadDataFromServer(uriBuilder.Uri);
					using (FileStream fileStream = File.Create(text2))
					{
						fileStream.Write(array, 0, array.Length);
					}
				}
				catch (WebException ex)
				{
					// Retry cases call this method again. HandleWebException returning true
					// retries with the same client. An FTP SendPasswordCommand status retries with
					// a fresh client stored in mGetDetailsWebClient. Login failures become
					// UserCannotLogInException.
					if (FtpHttpStream.HandleWebException(ex, this.mRootDirectory))
					{
						this.CloseXmlReader();
						return this.GetXmlReader(type, client);
					}
					if (ex.Response is FtpWebResponse)
					{
						FtpWebResponse ftpWebResponse = ex.Response as FtpWebResponse;
						if (ftpWebResponse.StatusCode == FtpStatusCode.SendPasswordCommand)
						{
							this.mGetDetailsWebClient = TORVATRAAuth.GetTrustClient();
							return this.GetXmlReader(type, this.mGetDetailsWebClient);
						}
						if (FtpHttpStream.UserCannotLogin(ex))
						{
							throw new UserCannotLogInException();
						}
						throw ex;
					}
					else
					{
						if (FtpHttpStream.UserCannotLogin(ex))
						{
							throw new UserCannotLogInException();
						}
						throw ex;
					}
				}
				catch (Exception ex2)
				{
					// Non-web failures are only logged and the reader is still opened on the
					// temporary path. If no file was ever written there, the error comes from
					// XmlReader.Create instead.
					TORVATRALog.Debug(ex2.ToString());
				}
				this.mFileReader = XmlReader.Create(text2, xmlReaderSettings);
			}
			else
			{
				string text3 = Path.Combine(this.mRootDirectory, Commons.IndexPath);
				text3 = Path.Combine(text3, type.Protocol);
				text3 = Path.Combine(text3, type.Name + ".xml");
				// A missing file is reported as a missing CD-ROM when CheckPath reports that drive
				// type, as a missing fixed drive when CheckPath does not report the path as fixed,
				// and otherwise as DeserializationException.
				bool flag = File.Exists(text3);
				if (!flag && DriverService.CheckPath(text3, DriveType.CDRom))
				{
					throw new CDRomNotFoundException(text3, DriveType.CDRom);
				}
				if (!flag && !DriverService.CheckPath(text3, DriveType.Fixed))
				{
					throw new CDRomNotFoundException(text3, DriveType.Fixed);
				}
				if (!flag)
				{
					throw new DeserializationException("Cannot find type data");
				}
				try
				{
					this.mFileStream = new FileStream(text3, FileMode.Open, FileAccess.Read);
					this.mFileReader = XmlReader.Create(this.mFileStream, xmlReaderSettings, text3);
				}
				catch (IOException)
				{
					throw;
				}
			}
			return this.mFileReader;
		}

		/// <summary>
		/// Creates temp/protocol, the folder PathToFile points into, so downloaded detail files
		/// have a place to land.
		/// </summary>
		private string CreateXmlFilesFolder(string protocol)
		{
			string text = DriverServiceSettings.DownloadTempPath;
			text = Path.Combine(text, protocol);
			if (!Directory.Exists(text))
			{
				Directory.CreateDirectory(text);
			}
			return text;
		}

		private string PathToFile(string fileName, string protocol)
		{
			return Path.Combine(Path.Combine(DriverServiceSettings.DownloadTempPath, protocol), fileName);
		}

		/// <summary>
		/// Removes the whole temporary folder, downloaded files included, not only the XML
		/// subfolders.
		/// </summary>
		private void RemoveTmpXmlFilesFolder()
		{
			IOServices.DeleteDirectory(DriverServiceSettings.DownloadTempPath);
		}

		/// <summary>
		/// Copies the type's detail entry into a MemoryStream held in mFileStream, so the returned
		/// reader stays usable after the archive is disposed. Any previous stream is disposed
		/// first. A missing entry throws IndexNotFoundException with the entry path.
		/// </summary>
		private XmlReader GetFileWithCompressFile(string compressedFiles, TORVATRA.Driver.Interface.IType type, XmlReaderSettings settings)
		{
			FileStream fileStream = new FileStream(compressedFiles, FileMode.Open, FileAccess.Read);
			ZipArchive zipArchive = new ZipArchive(fileStream);
			XmlReader result;
			using (zipArchive)
			{
				string text = Path.Combine(Commons.IndexPath, type.Protocol);
				text = Path.Combine(text, type.Name + ".xml");
				if (ZipHelper.GetEntryInvariantPathSeparator(zipArchive, text) == null)
				{
					throw new IndexNotFoundException(text);
				}
				if (this.mFileStream != null)
				{
					this.mFileStream.Dispose();
				}
				this.mFileStream = new MemoryStream();
				ZipHelper.GetEntryInvariantPathSeparator(zipArchive, text).Open().CopyTo(this.mFileStream);
				this.mFileStream.Seek(0L, SeekOrigin.Begin);
				result = XmlReader.Create(this.mFileStream, settings, text);
			}
			return result;
		}

		/// <summary>
		/// Turns a rooted FileSource into a path inside the archive by cutting at the first
		/// occurrence of deviceTypePath. Example: C:\src\Modbus\dev\a.xml with Modbus gives
		/// Modbus\dev\a.xml. Relative paths, and rooted ones that do not contain deviceTypePath,
		/// come back unchanged.
		/// </summary>
		private string GetFilePath(TORVATRA.Driver.Interface.IModelFile modelFile, string deviceTypePath)
		{
			string text = modelFile.FileSource;
			if (Path.IsPathRooted(text))
			{
				string[] separator = new string[]
				{
					deviceTypePath
				};
				string[] array = text.Split(separator, 2, StringSplitOptions.RemoveEmptyEntries);
				if (array != null && array.Length > 1)
				{
					StringBuilder stringBuilder = new StringBuilder();
					stringBuilder.Append(deviceTypePath);
					stringBuilder.Append(array[1]);
					text = stringBuilder.ToString().Trim();
				}
				return text;
			}
			return text;
		}

		/// <summary>
		/// Returns empty when the file's parent protocol matches and FileSource already contains
		/// devicePath. Otherwise it returns FileSource combined under devicePath.
		/// </summary>
		private string CheckFileSourcePath(TORVATRA.Driver.Interface.IModelFile model, string protocol, string devicePath)
		{
			if (model.Parent.Protocol == protocol && model.FileSource.Contains(devicePath))
			{
				return string.Empty;
			}
			return Path.Combine(devicePath, model.FileSource);
		}
	}
}
