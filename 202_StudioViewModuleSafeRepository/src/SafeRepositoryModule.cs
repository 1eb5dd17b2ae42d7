using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.SafeRepository;
using Studio.Data.Facade.Workers;
using Studio.Data.Facade.Workers.AddExistingFileWorkers;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.MsgBox;
using Studio.View.Controls.Dialog;
using Studio.View.Library.Module;

namespace Studio.View.Module.SafeRepository
{
	/// <summary>
	/// The safe repository commands of the start page and of the system tree menus, run through
	/// <see cref="SafeRepositoryManager"/>: log in, send files of a device to the device's repository
	/// (its reference and serial number), browse that repository and download the chosen files into
	/// the device's folders, add a file of the repository to a folder.
	/// </summary>
	public class SafeRepositoryModule : AbstractViewModule
	{
		public override string Name
		{
			get { return "SafeRepositoryModule"; }
		}

		protected override void OnInstall()
		{
		}

		protected override void OnUninstall()
		{
		}

		#region Login

		[CommandHandler("SafeRepositoryLogin")]
		public void OnSafeRepositoryLogin(object sender, EventArgs e)
		{
			if (Login())
			{
				StudioMessageBox.Show(string.Format(CultureInfo.InvariantCulture, "{0}: {1}", LanguageResources.GetString("Login"), SafeRepositoryManager.Instance.Username),
					LanguageResources.GetString("SafeRepositoryLogin"), MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
		}

		/// <summary>
		/// Logs in the way the configuration's SafeRepositoryLoginMode names: "Sso" through the
		/// single sign-on window, any other mode with a login and password; a refused login asks again.
		/// </summary>
		private bool Login()
		{
			SafeRepositoryManager manager = SafeRepositoryManager.Instance;
			try
			{
				if (string.Equals(manager.SafeRepositoryLoginMode, "Sso", StringComparison.OrdinalIgnoreCase))
				{
					string token = SR.ClientAPI.LoginSsoWindow.GetAccessToken();
					if (string.IsNullOrEmpty(token))
					{
						return false;
					}
					manager.LoginSSO(token);
					return true;
				}

				using (SafeRepositoryInputDialog dialog = new SafeRepositoryInputDialog(LanguageResources.GetString("SafeRepositoryLogin"), LanguageResources.GetString("Login"), string.Empty, LanguageResources.GetString("Password"), string.Empty, true))
				{
					while (dialog.ShowDialog(ApplicationController.GetActiveForm()) == DialogResult.OK)
					{
						try
						{
							manager.Login(dialog.First, dialog.Second);
							return true;
						}
						catch (SafeRepositoryUnauthorizedException)
						{
							ShowError(LanguageResources.GetString("ThePasswordOrUsernameYouHaveEnteredIsNotValid"));
						}
					}
				}
			}
			catch (Exception ex)
			{
				ShowError(ex);
			}
			return false;
		}

		/// <summary>
		/// True while a session is open, else after a login.
		/// </summary>
		private bool CheckLogin()
		{
			return SafeRepositoryManager.Instance.CheckLogin() || Login();
		}

		#endregion

		#region Send

		/// <summary>
		/// Sends the chosen files of the selected device, each tagged with the type of its folder.
		/// </summary>
		[CommandHandler("SafeRepositorySend")]
		public void OnSafeRepositorySend(object sender, EventArgs e)
		{
			DataDevice device = GetSelectedDevice();
			if (device == null || !CheckLogin() || !CheckProduct(device))
			{
				return;
			}

			string title = LanguageResources.GetString("SendSafeRepository");
			using (SafeRepositoryFilesDialog dialog = new SafeRepositoryFilesDialog(title, LanguageResources.GetString("FileName"), LanguageResources.GetString("FileType")))
			{
				foreach (DataFile file in device.GetAllChildrenByType<DataFile>())
				{
					DataFileFolder folder = file.GetFirstParentByType<DataFileFolder>();
					if (folder != null && !string.IsNullOrEmpty(SafeRepositoryTools.FileFolderEnumToSafeRepositoryTag(folder.FolderTypeId)))
					{
						dialog.AddRow(file, file.Name, SafeRepositoryTools.GetFileTypeTranslation(folder.FolderTypeId));
					}
				}
				if (dialog.ShowDialog(ApplicationController.GetActiveForm()) != DialogResult.OK || dialog.CheckedItems.Count == 0)
				{
					return;
				}

				try
				{
					foreach (DataFile file in dialog.CheckedItems)
					{
						string tag = SafeRepositoryTools.FileFolderEnumToSafeRepositoryTag(file.GetFirstParentByType<DataFileFolder>().FolderTypeId);
						SafeRepositoryManager.Instance.SendFileToSafeRepository(device.SafeRepositoryReference, device.SafeRepositorySerialNumber,
							new SafeRepositoryUploadFile(null, file.Name, FileUtilities.GetFullPath(file), new[] { tag }, null, false));
					}
				}
				catch (Exception ex)
				{
					ShowError(ex);
					return;
				}
				StudioMessageBox.Show(LanguageResources.GetString("OperationSuccess"), title, MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
		}

		#endregion

		#region Browse and add

		/// <summary>
		/// Lists the files of the selected device's repository with their tags; each chosen file goes
		/// into the device's folder of the type its tags name.
		/// </summary>
		[CommandHandler("SafeRepositoryBrowse")]
		public void OnSafeRepositoryBrowse(object sender, EventArgs e)
		{
			DataDevice device = GetSelectedDevice();
			if (device == null)
			{
				return;
			}

			string title = LanguageResources.GetString("BrowseSafeRepository");
			foreach (SafeRepositoryFile file in ChooseFiles(device, title, null))
			{
				FileFolderEnum folderType = GetFolderType(file);
				DataFileFolder folder = device.GetAllChildrenByType<DataFileFolder>().FirstOrDefault(f => f.FolderTypeId == (int)folderType);
				if (folder == null)
				{
					ShowError(string.Format(CultureInfo.InvariantCulture, "{0}: {1}", file.Name, LanguageResources.GetString("FileTypeIsNotDefinedInStudio")));
					continue;
				}
				AddToFolder(file, folder, title);
			}
		}

		/// <summary>
		/// Lists the files of the device's repository that belong in the selected folder; the chosen
		/// ones are added to it.
		/// </summary>
		[CommandHandler("SafeRepositoryAdd")]
		public void OnSafeRepositoryAdd(object sender, EventArgs e)
		{
			IElementProxy proxy = DataFacade.SelectedElement;
			DataFileFolder folder = proxy == null ? null : proxy.Data as DataFileFolder;
			DataDevice device = folder == null ? null : folder.GetFirstParentByType<DataDevice>();
			if (device == null)
			{
				return;
			}

			string title = LanguageResources.GetString("AddFilesFromSafeRepository");
			foreach (SafeRepositoryFile file in ChooseFiles(device, title, (FileFolderEnum)folder.FolderTypeId))
			{
				AddToFolder(file, folder, title);
			}
		}

		/// <summary>
		/// The repository files of the device (of one folder type, or all) the user checks.
		/// </summary>
		private List<SafeRepositoryFile> ChooseFiles(DataDevice device, string title, FileFolderEnum? folderType)
		{
			List<SafeRepositoryFile> chosen = new List<SafeRepositoryFile>();
			if (!CheckLogin() || !CheckProduct(device))
			{
				return chosen;
			}

			IEnumerable<SafeRepositoryFile> files;
			try
			{
				files = SafeRepositoryManager.Instance.GetSafeRepositoryFilesList(device.SafeRepositoryReference, device.SafeRepositorySerialNumber);
			}
			catch (Exception ex)
			{
				ShowError(ex);
				return chosen;
			}

			using (SafeRepositoryFilesDialog dialog = new SafeRepositoryFilesDialog(title, LanguageResources.GetString("FileName"), LanguageResources.GetString("Tags"),
				LanguageResources.GetString("Version"), LanguageResources.GetString("Size"), LanguageResources.GetString("Date")))
			{
				foreach (SafeRepositoryDownloadFile file in files)
				{
					if (folderType == null || GetFolderType(file) == folderType.Value)
					{
						dialog.AddRow(file, file.Name, string.Join(", ", file.Tags), file.Version, Convert.ToString(file.Size, CultureInfo.CurrentCulture),
							Convert.ToString(file.LastModificationDate, CultureInfo.CurrentCulture));
					}
				}
				if (dialog.ShowDialog(ApplicationController.GetActiveForm()) == DialogResult.OK)
				{
					chosen.AddRange(dialog.CheckedItems.Cast<SafeRepositoryFile>());
				}
			}
			return chosen;
		}

		/// <summary>
		/// Downloads the file into a temporary folder and adds it to the folder as an existing file.
		/// </summary>
		private void AddToFolder(SafeRepositoryFile file, DataFileFolder folder, string title)
		{
			IFileFolderProxy folderProxy = DataFacade.Proxies.Contains(folder) ? DataFacade.Proxies[folder] as IFileFolderProxy : null;
			if (folderProxy == null)
			{
				return;
			}

			string tempFolder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
			Directory.CreateDirectory(tempFolder);
			try
			{
				string path = Path.Combine(tempFolder, file.Name);
				using (HttpResponseMessage response = SafeRepositoryManager.Instance.DownloadFiles(new[] { file }))
				{
					File.WriteAllBytes(path, response.Content.ReadAsByteArrayAsync().Result);
				}
				using (AbstractAddExistingFileWorker worker = FileOperationWorkerFactory.GetAddExistingFileWorker(DataFacade, FilesManager, folderProxy, path))
				{
					using (ProgressDialog dialog = ProgressDialog.Create(title, string.Format(CultureInfo.InvariantCulture, "{0}...", file.Name),
						BackgroundChoiceButtons.YesAllNoCancel, worker, true))
					{
						dialog.Start(ApplicationController.GetActiveForm());
					}
					// A new file joins the folder; one that was overwritten is there already.
					if (worker.Succeeded)
					{
						foreach (IDatabaseElement element in worker.ResultElements.OfType<IDatabaseElement>().Where(element => !folder.Elements.Contains(element)))
						{
							DataFacade.MainContainer.Insert(element, folder);
						}
					}
				}
			}
			catch (Exception ex)
			{
				ShowError(ex);
			}
			finally
			{
				Directory.Delete(tempFolder, true);
			}
		}

		/// <summary>
		/// The folder type of the first tag that names one.
		/// </summary>
		private static FileFolderEnum GetFolderType(SafeRepositoryFile file)
		{
			foreach (string tag in file.Tags)
			{
				FileFolderEnum folderType = SafeRepositoryTools.SafeRepositoryTagToFileFolderEnum(tag);
				if (folderType != FileFolderEnum.Unknown)
				{
					return folderType;
				}
			}
			return FileFolderEnum.Unknown;
		}

		#endregion

		#region Device

		private DataDevice GetSelectedDevice()
		{
			IElementProxy proxy = DataFacade.SelectedElement;
			return proxy == null ? null : proxy.Data as DataDevice;
		}

		/// <summary>
		/// A device's repository is found by its reference and serial number; a device without them
		/// gets them from the user, and keeps them.
		/// </summary>
		private bool CheckProduct(DataDevice device)
		{
			if (!string.IsNullOrEmpty(device.SafeRepositoryReference) && !string.IsNullOrEmpty(device.SafeRepositorySerialNumber))
			{
				return true;
			}

			using (SafeRepositoryInputDialog dialog = new SafeRepositoryInputDialog(device.Name, LanguageResources.GetString("SRReference"), device.SafeRepositoryReference,
				LanguageResources.GetString("SRSerial"), device.SafeRepositorySerialNumber, false))
			{
				if (dialog.ShowDialog(ApplicationController.GetActiveForm()) != DialogResult.OK)
				{
					return false;
				}
				IElement original = ((ICloneable)device).Clone() as IElement;
				device.SafeRepositoryReference = dialog.First;
				device.SafeRepositorySerialNumber = dialog.Second;
				DataFacade.MainContainer.Update(original, device);
			}
			return true;
		}

		#endregion

		/// <summary>
		/// A repository that can't be reached gives no text of its own: its address is shown.
		/// </summary>
		private static void ShowError(Exception ex)
		{
			ShowError(ex is SafeRepositoryConnectionException
				? string.Format(CultureInfo.InvariantCulture, "{0}: {1}", LanguageResources.GetString("CannotLogIntoTheServer"), SafeRepositoryManager.Instance.SafeRepositoryWebApiUrl)
				: ex.Message);
		}

		private static void ShowError(string message)
		{
			StudioMessageBox.Show(message, LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
		}
	}
}
