/*
 * Opens a system storage file on a background thread and exposes its element tree as
 * StorageElement. OnDoWork chooses a path by file extension: an archive is unzipped into a
 * destination folder, a plain system file is used in place or copied there with its data folder,
 * and any other extension fails. It then connects a StorageManager and reads the structure,
 * converting the database once when the stored version is older but convertible. Afterwards the
 * connection is closed, and a temporary extraction folder is deleted, as is any destination folder
 * on cancel.
 */
using System;
using System.ComponentModel;
using System.IO;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.StorageManager;
using Studio.Data.Model;
using Studio.Data.Model.Exceptions.Database;
using Studio.Data.Model.Exceptions.DatabaseAdapter;
using Studio.Logger;

namespace Studio.View.Module.Systems.Workers
{
	internal class LoadSystemWorker : BackgroundOperation
	{
		private string pathToStorageFile;
		private string pathToDstFolder;

		/// <summary>
		/// True only when OnDoWork created a random temp folder for extraction; the finally block
		/// then deletes that folder.
		/// </summary>
		private bool isTempLocation;
		private DriverCollection drivers;

		/// <summary>
		/// Null until a load succeeds; derived workers may set it beforehand to skip loading.
		/// </summary>
		public IElement StorageElement { get; protected set; }

		#region Constructors

		public LoadSystemWorker(string pathToStorageFile, DriverCollection drivers)
		{
			this.pathToStorageFile = pathToStorageFile;
			this.pathToDstFolder = string.Empty;
			this.drivers = drivers;
		}

		public LoadSystemWorker(string pathToStorageFile, string pathToDstFolder, DriverCollection drivers)
		{
			this.pathToStorageFile = pathToStorageFile;
			this.pathToDstFolder = pathToDstFolder;
			this.drivers = drivers;
		}

		/// <summary>
		/// Leaves the path empty, so OnDoWork returns at once unless a derived class supplies
		/// StorageElement.
		/// </summary>
		protected LoadSystemWorker()
		{
		}

		#endregion Constructors

		protected override void OnDoWork(DoWorkEventArgs e)
		{

			base.OnDoWork(e);
			Succeeded = false;

			StorageManager storageManager = null;
			string storagePath = string.Empty;
			if (string.IsNullOrEmpty(pathToStorageFile))
			{
				return;
			}

			try
			{
				if (Canceled) return;

				// The extension is compared without its dot, ignoring case, against the current
				// and old archive and system extensions from settings.
				string extension = Path.GetExtension(pathToStorageFile).Replace(".", "");
				if (extension.Equals(Studio.Settings.Properties.Settings.Default.FileExtenstionSystemArchive, StringComparison.CurrentCultureIgnoreCase) ||
					extension.Equals(Studio.Settings.Properties.Settings.Default.OldFileExtenstionSystemArchive, StringComparison.CurrentCultureIgnoreCase))
				{
					//we need to extract sef file
					if (String.IsNullOrEmpty(pathToDstFolder))
					{
						//we need to extract to temp and destroy it afterwards
						pathToDstFolder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
						Directory.CreateDirectory(pathToDstFolder);
						isTempLocation = true;
					}
					else if (!Directory.Exists(pathToDstFolder))
					{
						//we need to extract to custom folder which must extist - otherwise create it
						Directory.CreateDirectory(pathToDstFolder);
					}

					ChangeMessage($"{LanguageResources.GetString("Extracting")}...");
					// UnzipStorage returns the path of the extracted storage file, which is then
					// opened.
					storagePath = StorageUtils.UnzipStorage(pathToStorageFile, pathToDstFolder);
				}
				else if (extension.Equals(Studio.Settings.Properties.Settings.Default.FileExtenstionSystem, StringComparison.CurrentCultureIgnoreCase) ||
						 extension.Equals(Studio.Settings.Properties.Settings.Default.OldFileExtenstionSystem, StringComparison.CurrentCultureIgnoreCase))
				{
					if (string.IsNullOrEmpty(pathToDstFolder))
					{
						// Without a destination folder, the original file is opened in place; with
						// one, the file and its data folder are copied there first.
						storagePath = pathToStorageFile;
					}
					else
					{
						if (!Directory.Exists(pathToDstFolder))
						{
							Directory.CreateDirectory(pathToDstFolder);
						}

						CopySystem(pathToStorageFile, pathToDstFolder);
						storagePath = Path.Combine(pathToDstFolder, Path.GetFileName(pathToStorageFile));
					}
				}
				else
				{
					ChangeMessage($"{LanguageResources.GetString("WrongSystemFileExtension")}.");
					return;
				}

				if (Canceled) return;

				storageManager = new StorageManager(storagePath);

				// A false result ends the run as failed; the finally block still closes the
				// manager.
				if (!storageManager.InitializeConnection())
				{
					ChangeMessage($"{LanguageResources.GetString("OperationFail")}.");
					return;
				}

				try
				{
					// A version mismatch raises DatabaseVersionException; only a version that
					// StorageUtils marks as convertible is upgraded, after which the structure is
					// read a second time.
					StorageElement = storageManager.GetSystemStructure();
				}
				catch (DatabaseVersionException dbVersionEx)
				{
					if (Canceled)
					{
						return;
					}

					if (StorageUtils.IsConvertable(dbVersionEx.ExistVersion, dbVersionEx.ExpectedVersion))
					{
						if (TryConvertDatabase(storageManager, dbVersionEx.ExistVersion, dbVersionEx.ExpectedVersion))
						{
							StorageElement = storageManager.GetSystemStructure();
						}
						else
						{
							if (!Canceled)
							{
								ChangeMessage($"{LanguageResources.GetString("OperationFail")}.");
							}

							return;
						}
					}
					else
					{
						if (!Canceled)
						{
							ChangeMessage($"{LanguageResources.GetString("OperationFail")}.");
						}

						return;
					}
				}

				if (Canceled) return;

				Succeeded = true;
				return;
			}
			catch (DatabaseApplicationException dbAppEx)
			{
				EventLogger.Instance.WriteException(dbAppEx);

				ChangeMessage($"{LanguageResources.GetString("TheApplicationVersionMustBe")}.");
				ChangeMessage($"{LanguageResources.GetString("OperationFail")}.");
				return;
			}
			catch (DatabaseErrorException dbex)
			{
				EventLogger.Instance.WriteException(dbex);
				ChangeMessage($"{string.Format(LanguageResources.GetString("UnableToReadFile"), storagePath)}.");
				ChangeMessage($"{LanguageResources.GetString("OperationFail")}.");
				return;
			}
			catch (Exception ex)
			{
				EventLogger.Instance.WriteException(ex);
				ChangeMessage($"{LanguageResources.GetString("Exception")}: {ex.Message}");
				ChangeMessage($"{LanguageResources.GetString("OperationFail")}.");
				return;
			}
			finally
			{
				if (storageManager != null)
				{
					storageManager.CloseConnection();
				}

				// On cancel, the destination folder is removed even when the caller supplied it,
				// so a cancelled copy leaves nothing behind.
				if (isTempLocation || Canceled)
				{
					//remove what was made
					if (Directory.Exists(pathToDstFolder))
					{
						Directory.Delete(pathToDstFolder, true);
					}
				}
			}
		}

		/// <summary>
		/// Closes the connection so the database file can be converted, then reopens it; on success
		/// it applies the post-conversion updates for each convertible source version, using the
		/// drivers. Any exception counts as failure, and a cancel after reopening returns false
		/// without a message.
		/// </summary>
		private bool TryConvertDatabase(StorageManager storageManager, string currentVersion, string expectedVersion)
		{
			bool convertSucced = false;
			ChangeMessage($"{LanguageResources.GetString("UpdatingConfiguration")}: {Path.GetFileNameWithoutExtension(storageManager.StoragePath)}.");
			try
			{
				storageManager.CloseConnection();

				convertSucced = StorageUtils.ConvertDatabase(storageManager, currentVersion, expectedVersion);

				storageManager.InitializeConnection();

				if (Canceled) return false;

				if (convertSucced)
				{
					StorageUtils.UpdateConvertedDatabase(storageManager, StorageUtils.GetConvertableSrcDBVersions(currentVersion, expectedVersion), drivers);
				}
			}
			catch (Exception)
			{
				convertSucced = false;
			}

			if (convertSucced)
			{
				ChangeMessage($"{Path.GetFileNameWithoutExtension(storageManager.StoragePath)} {LanguageResources.GetString("ConvertedSucessfully")}.");
			}
			else
			{
				ChangeMessage($"{Path.GetFileNameWithoutExtension(storageManager.StoragePath)} {LanguageResources.GetString("ConversionFailed")}.");
			}

			return convertSucced;
		}

		/// <summary>
		/// Copies the system file into the destination folder, overwriting any existing copy. It
		/// then copies the file's data folder, whose name StorageUtils derives from the file path,
		/// next to it when that folder exists.
		/// </summary>
		private void CopySystem(string srcSystemPath, string dstSystemPath)
		{
			if (!Directory.Exists(dstSystemPath))
			{
				Directory.CreateDirectory(dstSystemPath);
			}

			File.Copy(srcSystemPath, Path.Combine(dstSystemPath, Path.GetFileName(srcSystemPath)), true);

			string extension = Path.GetExtension(srcSystemPath).Replace(".", "");
			if (extension.Equals(Studio.Settings.Properties.Settings.Default.FileExtenstionSystem, StringComparison.CurrentCultureIgnoreCase) ||
				extension.Equals(Studio.Settings.Properties.Settings.Default.OldFileExtenstionSystem, StringComparison.CurrentCultureIgnoreCase))
			{
				string systemStorageFolder = Path.GetDirectoryName(srcSystemPath);
				string systemStorageDataFolderName = StorageUtils.GetStorageDataFolderName(srcSystemPath);
				string fullPathToSrcSystemDataFolder = Path.Combine(systemStorageFolder, systemStorageDataFolderName);
				string fullPathToDstSystemDataFolder = Path.Combine(dstSystemPath, systemStorageDataFolderName);

				if (Directory.Exists(fullPathToSrcSystemDataFolder))
				{
					CopyDirectory(fullPathToSrcSystemDataFolder, fullPathToDstSystemDataFolder);
				}
			}
		}

		/// <summary>
		/// Recursively copies files and subfolders, checking Canceled before each entry. Files are
		/// copied without overwrite, so an existing file makes File.Copy throw, and OnDoWork's
		/// catch reports the failure.
		/// </summary>
		private void CopyDirectory(string srcFolder, string dstFolder)
		{
			if (string.IsNullOrEmpty(srcFolder) || string.IsNullOrEmpty(dstFolder))
			{
				return;
			}

			if (Canceled) return;

			if (dstFolder.EndsWith(Path.DirectorySeparatorChar.ToString()))
			{
				dstFolder = $"{dstFolder}{Path.DirectorySeparatorChar}";
			}

			if (!Directory.Exists(dstFolder))
			{
				Directory.CreateDirectory(dstFolder);
			}

			//copy all the files and subfolders
			string[] folderFileSysEntries = Directory.GetFileSystemEntries(srcFolder);
			foreach (string fileSysEntry in folderFileSysEntries)
			{
				if (Canceled) return;

				string newPath = Path.Combine(dstFolder, Path.GetFileName(fileSysEntry));
				if (Directory.Exists(fileSysEntry))
				{
					CopyDirectory(fileSysEntry, newPath);

				}
				else
				{
					File.Copy(fileSysEntry, newPath, false);
				}
			}
		}
	}
}
