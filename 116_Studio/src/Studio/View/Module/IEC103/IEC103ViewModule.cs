/*
 * Connects the IEC103 protocol to the studio shell and answers its menu commands. On install it
 * adds tree node helpers to the general view module, registers the settings and measurement
 * editors, their file types and a file comparator, and subscribes to application closing. Every
 * public method is a command handler bound by name through a CommandHandler attribute. Most
 * handlers start from DataFacade.SelectedElement, walk up to a device, port and default
 * connection, look up that element's proxy in DataFacade.Proxies, and run a background worker
 * inside a modal ProgressDialog, usually after a TestConnectionWorker has succeeded. Two fields
 * carry a dialog choice from a chooser helper back to the handler that called it, so the chooser
 * must run before those fields are read.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.IO;
using Melrovex.Globalization;
using Melrovex.Registry;
using Melrovex.Win32.Interop;
using Microsoft.Win32;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Driver.File.Iec103;
using Studio.Data.Driver.Iec103;
using Studio.Data.Driver.Iec103.ExtendedPlatform;
using Studio.Data.Driver.Utilities;
using Studio.Data.Facade;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Events;
using Studio.Data.Model.Interface;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.MsgBox;
using Studio.Registry;
using Studio.View.Controls.Dialog;
using Studio.View.Library;
using Studio.View.Library.Classes;
using Studio.View.Library.Module;
using Studio.View.Module.Device;
using Studio.View.Module.Document;
using Studio.View.Module.Document.Dialogs;
using Studio.View.Module.Document.Disturbances;
using Studio.View.Module.General;
using Studio.View.Module.IEC103.Dialogs.CyclicSubstationScan;
using Studio.View.Module.IEC103.Dialogs.ExtPlatformDownload;
using Studio.View.Module.IEC103.Dialogs.ManageStation;
using Studio.View.Module.IEC103.Dialogs.ReadFiles;
using Studio.View.Module.IEC103.Documents.Compare;
using Studio.View.Module.IEC103.Documents.Disturbances;
using Studio.View.Module.IEC103.Documents.Dialogs;
using Studio.View.Module.IEC103.Documents.Readout;
using Studio.View.Module.IEC103.NodesHelpers;
using Studio.View.Module.IEC103.Workers;
using Studio.View.Module.IEC103.Dialogs;
using Studio.View.Module.IEC103.Workers.ExtendedPlatform;
using Studio.View.Module.IEC103.Workers.S30;
using Studio.Data.Facade.Connection;
using Studio.Settings.Properties;
using AppRegistry = Melrovex.Registry.AppRegistry;

namespace Studio.View.Module.IEC103
{
	/// <summary>
	/// The base class supplies DataFacade, FilesManager, ApplicationController and ExtenstionSites,
	/// which every handler here uses. OnInstall does all the wiring, and OnUninstall adds no
	/// teardown of its own.
	/// </summary>
	public class IEC103ViewModule : AbstractViewModule
	{
		/// <summary>
		/// Result codes of the two model-file choosers. Callers test the result with `!= 0`, and 0
		/// is Ok only because it is the first member. Reordering the members would change what that
		/// test accepts.
		/// </summary>
		public enum Error
		{
			Ok,
			Failed,
			Canceled,
			NothingToDo
		}

		/// <summary>
		/// Holds the name picked in the last chooser dialog. ChooseIEC61850ModelFile sets it to an
		/// ICD model. ChooseMCLModelFile sets it to a file name in the MCL folder, and
		/// OnImportMCLEvent then replaces that name with the full path. Nothing clears it between
		/// commands, so a value is only meaningful right after a chooser has returned Ok.
		/// </summary>
		private string mIecSelectedModel;

		/// <summary>
		/// Written only when the ICD export dialog closes with OK. OnExportICDEvent then copies it
		/// into the export worker.
		/// </summary>
		private bool mGenerateConfiguredICD;

		public override string Name
		{
			get
			{
				return "IEC103ViewModule";
			}
		}

		protected override void OnInstall()
		{
			// Node helpers and editors are only added to collections owned by other components.
			// The closing handler is attached only when an application controller exists; without
			// one, the restart question on exit is never asked.
			InstallNodeHelpers();
			InstallInternalEditors();
			if (base.ApplicationController != null)
			{
				base.ApplicationController.OnClosing += OnApplicationClosing;
			}
		}

		/// <summary>
		/// Before the application exits, offers to restart each device that allows file-transfer
		/// mode and whose extended-platform connection has AskForRestart set. The flag is cleared
		/// whether the answer is Yes or No, so each device is asked once per time the flag is
		/// raised. The cancel argument is never touched, so closing always goes on.
		/// </summary>
		private void OnApplicationClosing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			StorageProxy currentStorageProxy = GetCurrentStorageProxy();
			if (currentStorageProxy == null || currentStorageProxy.Data == null)
			{
				return;
			}
			// Only the storage returned by GetCurrentStorageProxy is searched, which is the first
			// element of the main container. Devices in any other element are not visited.
			DataDevice[] allChildrenByType = currentStorageProxy.Data.GetAllChildrenByType<DataDevice>();
			DataDevice[] array = allChildrenByType;
			foreach (DataDevice dataDevice in array)
			{
				if (!dataDevice.AllowFileTransferModeOperations)
				{
					continue;
				}
				IConnectionProxy defaultConnectionProxy = Toolbox.GetDefaultConnectionProxy(dataDevice.DefaultPort, base.DataFacade);
				// The chained null checks skip a device silently when it has no default connection
				// proxy or that proxy has no extended-platform task object.
				if (defaultConnectionProxy != null && defaultConnectionProxy.ExtPlatformConnProxyCommonTasks != null && defaultConnectionProxy.ExtPlatformConnProxyCommonTasks.AskForRestart)
				{
					if (StudioMessageBox.Show(string.Format(LanguageResources.GetString("FileTransferConnectionOnCloseQuestion"), dataDevice.Name), LanguageResources.GetString("Px30ExtendedPlatform"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
					{
						RestartDevice(dataDevice);
					}
					defaultConnectionProxy.ExtPlatformConnProxyCommonTasks.AskForRestart = false;
				}
			}
		}

		/// <summary>
		/// Returns the proxy of the main container's first element. It returns null when the
		/// container is empty, when no proxy is registered for that element, or when the proxy is
		/// not a StorageProxy. Contains is tested before the indexer, so the indexer is never used
		/// with a missing key.
		/// </summary>
		private StorageProxy GetCurrentStorageProxy()
		{
			if (base.DataFacade.MainContainer.Container.Elements.Count <= 0)
			{
				return null;
			}
			if (base.DataFacade.Proxies.Contains(base.DataFacade.MainContainer.Container.Elements[0]))
			{
				return base.DataFacade.Proxies[base.DataFacade.MainContainer.Container.Elements[0]] as StorageProxy;
			}
			return null;
		}

		protected override void OnUninstall()
		{
		}

		private void InstallInternalEditors()
		{
			// One editor instance serves both settings file types. The measurements type gets its
			// own editor. InstallFileType can return null, and then the editor stays in
			// FilesManager.Editors but is not linked to that type.
			IFileEditor fileEditor = new FileInternalEditorWithLanguage<Studio.View.Module.IEC103.Documents.IEC103SettingsDocument>("Studio IEC103 S&R Editor");
			base.FilesManager.Editors.Add(fileEditor);
			FileType fileType = base.FilesManager.InstallFileType(".x3v", (int)ProtocolTypeEnum.Iec103, "IEC103 Settings File");
			if (fileType != null)
			{
				fileType.RelatedEditors.Add(fileEditor);
			}
			// This file type is given a regular expression in angle brackets rather than a literal
			// extension. The expression accepts one letter out of d, f, k, m, p, q, r, s, t, u or
			// w in either case, then a digit from 1 to 9, then v or V.
			fileType = base.FilesManager.InstallFileType(".<^[dfkmpqrstuwDFKMPQRSTUW][1-9][vV]$>", (int)ProtocolTypeEnum.Iec103, "IEC103 PG89 & PG88 Settings File");
			if (fileType != null)
			{
				fileType.RelatedEditors.Add(fileEditor);
			}
			IFileEditor fileEditor2 = new FileInternalEditor<IEC103ReadoutDocument>("Studio IEC103 Measurements Editor");
			base.FilesManager.Editors.Add(fileEditor2);
			FileType fileType2 = base.FilesManager.InstallFileType(".mea", (int)ProtocolTypeEnum.Iec103, "IEC103 Measurements File");
			if (fileType2 != null)
			{
				fileType2.RelatedEditors.Add(fileEditor2);
			}
			// The comparator pattern spans four characters: any first character (for example the
			// dot of ".x3v"), a letter from the set above or x, a digit from 0 to 9, and v. So
			// ".x3v" and ".d0v" match here, although the settings file type above accepts neither
			// x nor the digit 0.
			base.FilesManager.Comparators.Add(new GenericFileComparator<IEC103CompareDocument>("^.[xdfkmpqrstuwXDFKMPQRSTUW][0-9][vV]$", (int)ProtocolTypeEnum.Iec103));
		}

		private void InstallNodeHelpers()
		{
			// Helpers are added only when the general view module is already present in
			// ViewModulesCollection under that key and really is of that type. Otherwise none of
			// the sixteen helpers below are registered, and no message is shown.
			if (ViewModulesCollection.Instance.Contains("Studio.View.Module.General.ViewModule") && ViewModulesCollection.Instance["Studio.View.Module.General.ViewModule"] is Studio.View.Module.General.ViewModule viewModule)
			{
				viewModule.NodeHelpers.Add(new IEC103DeviceNodeHelper());
				viewModule.NodeHelpers.Add(new IEC103DevicePortNodeHelper());
				viewModule.NodeHelpers.Add(new IEC103LogFolderNodeHelper());
				viewModule.NodeHelpers.Add(new IEC103BTCFolderNodeHelper());
				viewModule.NodeHelpers.Add(new IEC103SettingsFolderNodeHelper());
				viewModule.NodeHelpers.Add(new IEC103ReadoutFolderNodeHelper());
				viewModule.NodeHelpers.Add(new IEC103MenuFolderNodeHelper());
				viewModule.NodeHelpers.Add(new IEC103DRFolderNodeHelper());
				viewModule.NodeHelpers.Add(new IEC103IEC61850FolderNodeHelper());
				viewModule.NodeHelpers.Add(new IEC103IEC61850Ed2FolderNodeHelper());
				viewModule.NodeHelpers.Add(new IEC103S30DisturbanceRecordsNodeHelper());
				viewModule.NodeHelpers.Add(new IEC103S30FilesNodeHelper());
				viewModule.NodeHelpers.Add(new IEC103S30DailyLogsNodeHelper());
				viewModule.NodeHelpers.Add(new IEC103S30DataExchangeNodeHelper());
				viewModule.NodeHelpers.Add(new IEC103S30InnerDisturbanceRecordsNodeHelper());
				viewModule.NodeHelpers.Add(new IEC103S30StationFolderNodeHelper());
			}
		}

		[CommandHandler("ChangeLanguage")]
		public void OnLanguageChange(object sender, EventArgs args)
		{
			// The three preconditions are checked once here, for all three tools together. A
			// missing installation path, a path that does not exist, or an empty language only
			// logs a warning and skips every tool. Each helper below reads the installation path
			// from the registry again on its own.
			string language = Studio.Registry.Settings.Instance.Language;
			string valueAsString = AppRegistry.GetValueAsString("Path");
			string text = "S&R-103";
			if (string.IsNullOrEmpty(valueAsString))
			{
				EventLogger.Instance.WriteWarning($"Unable to change the language of the {text}. Cause: Tortenor Studio installation path cannot be retrieved from the registry.");
				return;
			}
			if (!Directory.Exists(valueAsString))
			{
				EventLogger.Instance.WriteWarning($"Unable to change the language of the {text}. Cause: Tortenor Studio installation path retrieved from the registry is invalid ({valueAsString}).");
				return;
			}
			if (string.IsNullOrEmpty(language))
			{
				EventLogger.Instance.WriteWarning($"Unable to change the language of the {text}. Cause: Cannot retrieve current Tortenor Studio language from the registry.");
				return;
			}
			// The three updates are independent. A failure in one only logs its own warning, and
			// the next update still runs.
			ChangePSLEditorPx30Language(language);
			ChangeBTCLanguage(language);
			ChangeEViewLanguage(language);
		}

		private static void ChangePSLEditorPx30Language(string language)
		{
			ChangeIniFileLanguage(language, "S&R-103", "PSL Editor (Px30).ini", "Settings");
		}

		private static void ChangeBTCLanguage(string language)
		{
			ChangeIniFileLanguage(language, Path.Combine("S&R-103", "Btc"), "BTC.ini", "LastSettings");
		}

		/// <summary>
		/// Writes a language display name as the ResLanguage key of the given section, in an ini
		/// file inside a subfolder of the installation path. The culture code is upper-cased before
		/// matching, so "de-de" and "DE-DE" both give "Deutsch". Any other code, such as "it-IT",
		/// falls back to "English" and logs a warning, but the write still happens.
		/// </summary>
		private static void ChangeIniFileLanguage(string language, string appName, string fileName, string settingSectionName)
		{
			string text = Path.Combine(AppRegistry.GetValueAsString("Path"), appName);
			if (!Directory.Exists(text))
			{
				EventLogger.Instance.WriteWarning($"Unable to change the language of the {appName}. Cause: Path to {appName} is invalid ({text}).");
				return;
			}
			string value = Path.Combine(text, fileName);
			string text2 = language.ToUpper();
			string value2 = text2 switch
			{
				"EN-GB" => "English", 
				"DE-DE" => "Deutsch", 
				"FR-FR" => "Francais", 
				_ => "English", 
			};
			if (text2 != "EN-GB" && text2 != "DE-DE" && text2 != "FR-FR")
			{
				EventLogger.Instance.WriteWarning("Unable to change the language of the " + appName + ". Cause: Specified language is unavailable. English language will be used instead.");
			}
			// If ToolsLanguageChangeUtils.FileLocked reports the ini file as locked, the write is
			// skipped and only a warning is logged. No retry follows.
			if (ToolsLanguageChangeUtils.FileLocked(value))
			{
				EventLogger.Instance.WriteWarning("Unable to change the language of the " + appName + ". Cause: " + appName + " is probably in use.");
				return;
			}
			try
			{
				// Kernel32.WritePrivateProfileString wraps the Win32 call of the same name. Any
				// exception it raises is logged as a write failure and not passed on to the
				// command.
				Kernel32.WritePrivateProfileString(settingSectionName, "ResLanguage", value2, value);
			}
			catch
			{
				EventLogger.Instance.WriteWarning("Unable to change the language of the " + appName + ". Cause: Cannot write data to the language file (" + value + ").");
			}
		}

		/// <summary>
		/// Uses the same culture-to-name mapping and fallback as the ini helper, but stores the
		/// name in a value under a current-user registry key instead of a file. The lock check is
		/// made on the tool's executable in the tools folder, and the registry value is left alone
		/// while that file is locked.
		/// </summary>
		private static void ChangeEViewLanguage(string language)
		{
			string text = "EView";
			string text2 = Path.Combine(AppRegistry.GetValueAsString("Path"), "S&R-103");
			if (!Directory.Exists(text2))
			{
				EventLogger.Instance.WriteWarning($"Unable to change the language of the {text}. Cause: Path to {text} is invalid ({text2}).");
				return;
			}
			string text3 = language.ToUpper();
			string valueName = text3 switch
			{
				"EN-GB" => "English", 
				"DE-DE" => "Deutsch", 
				"FR-FR" => "Francais", 
				_ => "English", 
			};
			if (text3 != "EN-GB" && text3 != "DE-DE" && text3 != "FR-FR")
			{
				EventLogger.Instance.WriteWarning("Unable to change the language of the " + text + ". Cause: Specified language is unavailable. English language will be used instead.");
			}
			string path = Path.Combine(text2, "EView.exe");
			if (ToolsLanguageChangeUtils.FileLocked(path))
			{
				EventLogger.Instance.WriteWarning("Unable to change the language of the " + text + ". Cause: " + text + " is probably in use.");
				return;
			}
			try
			{
				// If opening the key or setting the value throws, the catch logs a warning. A null
				// key from OpenCurrUserSubKey ends up there too, through the exception thrown by
				// SetValue. Close sits inside the try block, so it does not run after such a
				// failure.
				RegistryKey registryKey = AppRegistry.OpenCurrUserSubKey("EView\\Settings");
				registryKey.SetValue("ResLanguage", valueName, RegistryValueKind.String);
				registryKey.Close();
			}
			catch
			{
				EventLogger.Instance.WriteWarning("Unable to change the language of the " + text + ". Cause: Cannot set the language registry entry.");
			}
		}

		[CommandHandler("UpdateDesignVersion")]
		public void OnUpdateDesignVersion(object sender, EventArgs e)
		{
			// The command sender must be the settings file object itself; any other sender makes
			// the command do nothing.
			AIec103FileByDotNet fileObject = sender as AIec103FileByDotNet;
			if (fileObject == null)
			{
				return;
			}
			// GetDefaultConnectionProxy(out) already shows its own message when the device, port
			// or connection is missing, so a null result here ends the command without another
			// prompt.
			GetDefaultConnectionProxy(out IConnectionProxy proxy);
			if (proxy == null)
			{
				return;
			}
			// The progress dialog is disposed explicitly inside the using block. The worker is
			// disposed only after that, when the block ends.
			using (DVUpdateWorker backgroundOperation = new DVUpdateWorker(base.DataFacade, proxy, fileObject))
			{
				ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("Update"), LanguageResources.GetString("PleaseWait") + "...", backgroundOperation, false);
				progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
				progressDialog.Dispose();
			}
		}

		[CommandHandler("LogFileDesignVersion")]
		public void OnLogFileDesignVersion(object sender, EventArgs e)
		{
			AIec103FileByDotNet fileObject = sender as AIec103FileByDotNet;
			if (fileObject == null)
			{
				return;
			}
			GetDefaultConnectionProxy(out IConnectionProxy proxy);
			if (proxy == null)
			{
				return;
			}
			using SaveFileDialog saveFileDialog = new SaveFileDialog();
			saveFileDialog.Filter = LanguageResources.GetString("DesignVersionFile") + "|*.txt";
			saveFileDialog.Title = LanguageResources.GetString("SaveAs");
			// The save dialog opens on the active form. Cancelling it ends the command before any
			// worker is created.
			if (saveFileDialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) != DialogResult.OK)
			{
				return;
			}
			string fileName = saveFileDialog.FileName;
			using DVReportToLogFileWorker backgroundOperation = new DVReportToLogFileWorker(base.DataFacade, proxy, fileObject, fileName);
			ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("LogFile") + "...", LanguageResources.GetString("PleaseWait") + "...", backgroundOperation, true);
			progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
			progressDialog.Dispose();
			// The text file is opened in the dock panel only when the status is Success. The path
			// comes from the worker's logFilePath, not from the save dialog's FileName.
			if (backgroundOperation.Status == BackgroundOperationStatus.Success)
			{
				base.FilesManager.OpenTextFile(backgroundOperation.logFilePath, base.ExtenstionSites[KnownExtensionSites.DockPanel] as WinFormsUI.Docking.DockPanel);
			}
		}

		[CommandHandler("@S30ManageStations")]
		public void OnS30ManageStations(object sender, EventArgs e)
		{
			// Three stages run in order: read the current station list of the selected folder, let
			// the user edit it, then apply the result. Each stage ends the command on failure or
			// cancel. The update worker receives both the list as read and the edited list.
			IElementProxy selectedElement = base.DataFacade.SelectedElement;
			if (selectedElement == null)
			{
				return;
			}
			if (!(selectedElement.Data is DataFileFolder currentFolder))
			{
				return;
			}
			StationFolder[] readResultList;
			using (S30StationListWorker s30StationListWorker = new S30StationListWorker(currentFolder))
			{
				ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("Update"), LanguageResources.GetString("PleaseWait") + "...", s30StationListWorker, true);
				progressDialog.Start();
				progressDialog.Dispose();
				if (!s30StationListWorker.Succeeded)
				{
					return;
				}
				// The read list is copied into a local before the list worker is disposed at the
				// end of its using block.
				readResultList = s30StationListWorker.readResultList;
			}
			StationFolder[] resultStationList;
			using (ManageStationDialog manageStationDialog = new ManageStationDialog(readResultList))
			{
				if (manageStationDialog.ShowDialog() != DialogResult.OK)
				{
					return;
				}
				resultStationList = manageStationDialog.ResultStationList;
			}
			using S30StationFoldersUpdateWorker s30StationFoldersUpdateWorker = new S30StationFoldersUpdateWorker(base.DataFacade, currentFolder, readResultList, resultStationList);
			ProgressDialog progressDialog2 = ProgressDialog.Create(LanguageResources.GetString("Update"), LanguageResources.GetString("PleaseWait") + "...", s30StationFoldersUpdateWorker, true);
			progressDialog2.Start();
			progressDialog2.Dispose();
		}

		[CommandHandler("@S30ReadFiles")]
		public void OnS30ReadFiles(object sender, EventArgs e)
		{
			// The second lookup below walks the same path again, but it only runs once this one
			// has found a connection, so no message is shown twice. The DataConnection itself is
			// used only for its name in the progress text.
			GetDefaultDataConnection(out DataConnection connection);
			if (connection == null)
			{
				return;
			}
			GetDefaultConnectionProxy(out IConnectionProxy proxy);
			if (proxy == null)
			{
				return;
			}
			IElementProxy selectedElement = base.DataFacade.SelectedElement;
			if (selectedElement == null)
			{
				return;
			}
			if (!(selectedElement.Data is DataFileFolder dataFileFolder))
			{
				return;
			}
			using TestConnectionWorker testConnectionWorker = new TestConnectionWorker(proxy, base.DataFacade, true);
			ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("TestConnection"), LanguageResources.GetString("ConnectionTest") + " '" + connection.Name + "'...", testConnectionWorker, true);
			progressDialog.Start();
			progressDialog.Dispose();
			if (testConnectionWorker.Succeeded)
			{
				DialogReadFiles dialogReadFiles = new DialogReadFiles(proxy, base.DataFacade, dataFileFolder);
				dialogReadFiles.ShowDialog();
				// HangUpButAsk is reached only after a successful test and after the read-files
				// dialog has closed. A failed test returns without calling it.
				Studio.Data.Facade.Connection.RestrictedConnectionsManager.Instance.ModemConn.HangUpButAsk(proxy);
			}
		}

		[CommandHandler("@S30DeleteStation")]
		public void OnS30DeleteStation(object sender, EventArgs e)
		{
			IElementProxy selectedElement = base.DataFacade.SelectedElement;
			if (selectedElement == null)
			{
				return;
			}
			using DeleteElementWorker deleteElementWorker = new DeleteElementWorker(base.DataFacade, base.FilesManager, selectedElement);
			using ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("Delete"), LanguageResources.GetString("AreYouSureYouWantToDelete"), BackgroundChoiceButtons.YesNo, deleteElementWorker, true);
			progressDialog.Start();
		}

		[CommandHandler("Iec103ExtendedPlatformSendFirmware")]
		public void OnIec103ExtendedPlatformSendFirmware(object sender, EventArgs e)
		{
			IElementProxy selectedElement = base.DataFacade.SelectedElement;
			if (selectedElement == null)
			{
				return;
			}
			// Resolves the device: the selection itself, or else its nearest device ancestor.
			// Child devices are looked up only to decide whether to show the "no devices" message.
			DataDevice dataDevice = selectedElement.Data as DataDevice;
			if (dataDevice == null)
			{
				dataDevice = selectedElement.Data.GetFirstParentByType<DataDevice>();
			}
			DataDevice[] array = null;
			if (dataDevice == null)
			{
				array = selectedElement.Data.GetAllChildrenByType<DataDevice>();
			}
			if (dataDevice == null && (array == null || array.GetLength(0) < 1))
			{
				IApplicationController applicationController = ServicesManager.Get<IApplicationController>();
				StudioMessageBox.Show(applicationController.GetActiveForm(), LanguageResources.GetString("SelectedElementDoesNotContainDevices"), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
			}
			else
			{
				// When the selection has devices below it but is not inside a device, dataDevice
				// is still null here, and SendFirmware returns at once without a message.
				SendFirmware(dataDevice);
			}
		}

		/// <summary>
		/// Flow: pick a port, get its default connection and that connection's proxy, test the
		/// connection, let the user choose a firmware file, authenticate, then send. The port is
		/// the selected element when that is a port, otherwise the device's default port. A missing
		/// port or connection shows an error, and a missing proxy ends the command silently.
		/// </summary>
		private void SendFirmware(DataDevice device)
		{
			if (device == null)
			{
				return;
			}
			_ = base.DataFacade.Proxies[device];
			DataDevicePort dataDevicePort = base.DataFacade.SelectedElement.Data as DataDevicePort;
			if (dataDevicePort == null)
			{
				dataDevicePort = device.DefaultPort;
			}
			if (dataDevicePort == null)
			{
				IApplicationController applicationController = ServicesManager.Get<IApplicationController>();
				StudioMessageBox.Show(applicationController.GetActiveForm(), LanguageResources.GetString("PleaseConfigureAtLeastOneDeviceInterface"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
				return;
			}
			DataConnection defaultConnection = dataDevicePort.DefaultConnection;
			if (defaultConnection == null)
			{
				IApplicationController applicationController2 = ServicesManager.Get<IApplicationController>();
				StudioMessageBox.Show(applicationController2.GetActiveForm(), LanguageResources.GetString("PleaseDefineConnection"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
				return;
			}
			if (!base.DataFacade.Proxies.Contains(defaultConnection))
			{
				return;
			}
			IConnectionProxy connectionProxy = base.DataFacade.Proxies[defaultConnection] as IConnectionProxy;
			if (connectionProxy == null)
			{
				return;
			}
			using (TestConnectionWorker testConnectionWorker = new TestConnectionWorker(connectionProxy, base.DataFacade, true))
			{
				ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("TestConnection"), LanguageResources.GetString("ConnectionTest") + " '" + defaultConnection.Name + "'...", testConnectionWorker, true);
				progressDialog.Start();
				progressDialog.Dispose();
				if (!testConnectionWorker.Succeeded)
				{
					return;
				}
			}
			string text = string.Empty;
			using (OpenFileDialog openFileDialog = new OpenFileDialog())
			{
				openFileDialog.RestoreDirectory = true;
				// Two filter entries are offered, *.ifs and *.efs, one at a time. The chosen path
				// goes to the worker unchanged.
				openFileDialog.Filter = "(*.ifs)|*.ifs|(*.efs)|*.efs";
				if (openFileDialog.ShowDialog() != DialogResult.OK)
				{
					return;
				}
				text = openFileDialog.FileName;
			}
			using ExtPlatformSendFirmwareWorker backgroundOperation = new ExtPlatformSendFirmwareWorker(connectionProxy, base.DataFacade, text);
			UserAuthenticationDialog userAuthenticationDialog = new UserAuthenticationDialog();
			// Authorization is first tried with the dialog's current credentials before the dialog
			// has ever been shown. After each refusal, the wrong-credentials notice is switched on
			// only if a login or password had been entered; the fields are then cleared and the
			// dialog is shown again. Cancel ends the command without sending. For example, a
			// refused first try with both fields empty shows no notice, while a refused typed
			// login does.
			while (!backgroundOperation.Authorization(userAuthenticationDialog.Login, userAuthenticationDialog.Password))
			{
				if (!string.IsNullOrEmpty(userAuthenticationDialog.Login) || !string.IsNullOrEmpty(userAuthenticationDialog.Password))
				{
					userAuthenticationDialog.ShowWrongCredentialsMessage = true;
				}
				userAuthenticationDialog.CleanCredentials();
				if (userAuthenticationDialog.ShowDialog() == DialogResult.Cancel)
				{
					return;
				}
			}
			ProgressDialog progressDialog2 = ProgressDialog.Create(LanguageResources.GetString("SendingFile"), LanguageResources.GetString("SendingFile"), backgroundOperation, false);
			progressDialog2.Start();
			progressDialog2.Dispose();
		}

		[CommandHandler("Iec103ExtendedPlatformRestartDevice")]
		public void OnIec103ExtendedPlatformRestartDevice(object sender, EventArgs e)
		{
			// Resolves the device the same way as the firmware handler. A selection with devices
			// only below it passes the check but reaches RestartDevice with null, which returns at
			// once.
			IElementProxy selectedElement = base.DataFacade.SelectedElement;
			if (selectedElement == null)
			{
				return;
			}
			DataDevice dataDevice = selectedElement.Data as DataDevice;
			if (dataDevice == null)
			{
				dataDevice = selectedElement.Data.GetFirstParentByType<DataDevice>();
			}
			DataDevice[] array = null;
			if (dataDevice == null)
			{
				array = selectedElement.Data.GetAllChildrenByType<DataDevice>();
			}
			if (dataDevice == null && (array == null || array.GetLength(0) < 1))
			{
				IApplicationController applicationController = ServicesManager.Get<IApplicationController>();
				StudioMessageBox.Show(applicationController.GetActiveForm(), LanguageResources.GetString("SelectedElementDoesNotContainDevices"), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
			}
			else
			{
				RestartDevice(dataDevice);
			}
		}

		/// <summary>
		/// Also called from OnApplicationClosing, where the selection may be null or belong to
		/// another device. So a selected port is used only when its nearest device ancestor is this
		/// device; otherwise the default port is used. No connection test runs before the restart
		/// worker.
		/// </summary>
		private void RestartDevice(DataDevice device)
		{
			if (device == null)
			{
				return;
			}
			_ = base.DataFacade.Proxies[device];
			DataDevicePort dataDevicePort = base.DataFacade.SelectedElement?.Data as DataDevicePort;
			if (dataDevicePort == null || dataDevicePort.GetFirstParentByType<DataDevice>() != device)
			{
				dataDevicePort = device.DefaultPort;
			}
			if (dataDevicePort == null)
			{
				IApplicationController applicationController = ServicesManager.Get<IApplicationController>();
				StudioMessageBox.Show(applicationController.GetActiveForm(), LanguageResources.GetString("PleaseConfigureAtLeastOneDeviceInterface"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
				return;
			}
			DataConnection defaultConnection = dataDevicePort.DefaultConnection;
			if (defaultConnection == null)
			{
				IApplicationController applicationController2 = ServicesManager.Get<IApplicationController>();
				StudioMessageBox.Show(applicationController2.GetActiveForm(), LanguageResources.GetString("PleaseDefineConnection"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
				return;
			}
			if (!base.DataFacade.Proxies.Contains(defaultConnection))
			{
				return;
			}
			IConnectionProxy connectionProxy = base.DataFacade.Proxies[defaultConnection] as IConnectionProxy;
			if (connectionProxy != null)
			{
				using ExtPlatformRestartDeviceWorker backgroundOperation = new ExtPlatformRestartDeviceWorker(connectionProxy, base.DataFacade);
				ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("RestartDevice"), LanguageResources.GetString("DeviceRestartInProgress"), backgroundOperation, false);
				progressDialog.Start();
				progressDialog.Dispose();
			}
		}

		/// <summary>
		/// Handles the shared FileFolderOperation command, but only for ExtractAll on a folder with
		/// type id 8. The event must also have a reporter and must not be Processed yet. One
		/// extraction worker is queued per log kind, each with its own file-name prefix, and the
		/// event is then marked Processed.
		/// </summary>
		[CommandHandler("FileFolderOperation")]
		public void OnFileFolderOperationLogRecordsExtractAll(object sender, EventArgs e)
		{
			if (e is not CommandEventArgs commandEventArgs)
			{
				return;
			}
			if (!(commandEventArgs.EventArguments is FolderOperationEventArgs folderOperationEventArgs))
			{
				return;
			}
			if (folderOperationEventArgs.Operation != FileFolderOperationEnum.ExtractAll || folderOperationEventArgs.Processed || folderOperationEventArgs.Reporter == null || folderOperationEventArgs.Folder == null || folderOperationEventArgs.Folder.TypedData == null || folderOperationEventArgs.Folder.TypedData.FolderTypeId != 8)
			{
				return;
			}
			// GetExtractRecordsWorker returns null for a log kind the device does not support, and
			// that null is passed to AddWorker as it is. Only the diagnostic log object is built
			// with true; the single-log command uses its parameterless constructor.
			folderOperationEventArgs.AddWorker(GetExtractRecordsWorker(folderOperationEventArgs.Folder, new AIec103LogFileDiagnostic(true), "DGR"));
			folderOperationEventArgs.AddWorker(GetExtractRecordsWorker(folderOperationEventArgs.Folder, new AIec103LogFileGroundFault(), "GFR"));
			folderOperationEventArgs.AddWorker(GetExtractRecordsWorker(folderOperationEventArgs.Folder, new AIec103LogFileMonitor(), "MNR"));
			folderOperationEventArgs.AddWorker(GetExtractRecordsWorker(folderOperationEventArgs.Folder, new AIec103LogFileOperate(), "OPR"));
			folderOperationEventArgs.AddWorker(GetExtractRecordsWorker(folderOperationEventArgs.Folder, new AIec103LogFileOverload(), "OLR"));
			folderOperationEventArgs.Processed = true;
		}

		/// <summary>
		/// Owns records. Every early exit disposes it, and on success it is handed to the new
		/// worker. Support is checked against the device and its local data model path. The worker
		/// is then built in ExtractAllFiles mode, with the device's telegram directory.
		/// </summary>
		private ExtractIEC103EventsWorker GetExtractRecordsWorker(IFileFolderProxy folderProxy, AIec103LogFile records, string fileNamePrecedessor)
		{
			if (folderProxy == null)
			{
				records.Dispose();
				return null;
			}
			DataDevice firstParentByType = folderProxy.Data.GetFirstParentByType<DataDevice>();
			if (firstParentByType == null)
			{
				records.Dispose();
				return null;
			}
			if (!records.IsSupported(firstParentByType, Document.Helper.GetLocalDatamodelPath(base.DataFacade, firstParentByType)))
			{
				records.Dispose();
				return null;
			}
			return new ExtractIEC103EventsWorker(folderProxy.Path, base.DataFacade, folderProxy, records, fileNamePrecedessor, ExtractIEC103EventsWorker.OperationType.ExtractAllFiles, Document.Helper.GetTelegramDirectory(base.DataFacade, firstParentByType));
		}

		/// <summary>
		/// Each of these five handlers creates a new log object and passes it to DoExtractRecords
		/// together with its prefix. DoExtractRecords then owns the object and disposes it. The
		/// prefixes are the same as in the extract-all handler above.
		/// </summary>
		[CommandHandler("DeviceExctractDiagnosticEvents")]
		public void OnExtractDiagnosticEvents(object sender, EventArgs e)
		{
			AIec103LogFileDiagnostic records = new AIec103LogFileDiagnostic();
			DoExtractRecords(records, "DGR");
		}

		[CommandHandler("DeviceExctractGroundEvents")]
		public void OnExtractGroundEvents(object sender, EventArgs e)
		{
			AIec103LogFileGroundFault records = new AIec103LogFileGroundFault();
			DoExtractRecords(records, "GFR");
		}

		[CommandHandler("DeviceExctractMonitorEvents")]
		public void OnExtractMonitorEvents(object sender, EventArgs e)
		{
			AIec103LogFileMonitor records = new AIec103LogFileMonitor();
			DoExtractRecords(records, "MNR");
		}

		[CommandHandler("DeviceExctractOperateEvents")]
		public void OnExtractOperateEvents(object sender, EventArgs e)
		{
			AIec103LogFileOperate records = new AIec103LogFileOperate();
			DoExtractRecords(records, "OPR");
		}

		[CommandHandler("DeviceExctractOverloadEvents")]
		public void OnExtractOverloadEvents(object sender, EventArgs e)
		{
			AIec103LogFileOverload records = new AIec103LogFileOverload();
			DoExtractRecords(records, "OLR");
		}

		[CommandHandler("FileIec103ConvertSettingsFile")]
		public void OnConvertSettingsFile(object sender, EventArgs e)
		{
			// Any selection that is not a file proxy with the IEC103 protocol type is ignored
			// without a message.
			if (!(base.DataFacade.SelectedElement is IFileProxy fileProxy) || fileProxy.TypedData.ProtocolType != (int)ProtocolTypeEnum.Iec103)
			{
				return;
			}
			DialogConvertSettingsFile dialogConvertSettingsFile = new DialogConvertSettingsFile(fileProxy);
			dialogConvertSettingsFile.ShowDialog();
		}

		/// <summary>
		/// The same worker and progress dialog run twice. The first run, in Reading mode, loads the
		/// settings file. Then the user picks a model and a destination, and the second run uses
		/// Exporting mode. A file with another protocol gets a "not supported" message. Failure or
		/// cancel at any stage ends the command.
		/// </summary>
		[CommandHandler("FileExportICD")]
		public void OnExportICDEvent(object sender, EventArgs e)
		{
			if (!(base.DataFacade.SelectedElement is IFileProxy iFileProxy))
			{
				return;
			}
			if (iFileProxy.TypedData.ProtocolType != (int)ProtocolTypeEnum.Iec103)
			{
				IApplicationController applicationController = ServicesManager.Get<IApplicationController>();
				StudioMessageBox.Show(applicationController.GetActiveForm(), LanguageResources.GetString("SelectedObjectDoNotSupport") + " " + LanguageResources.GetString("ExportICD"), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				return;
			}
			using ExportSettingsFileToICDWorker backgroundOperation = new ExportSettingsFileToICDWorker(iFileProxy);
			ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("ExportICD") + "...", LanguageResources.GetString("PleaseWait") + "...", backgroundOperation, true);
			// The mode is set after Create and before each Start. The same dialog instance is
			// started again later with Exporting mode.
			backgroundOperation.Mode = ExportSettingsFileToICDWorker.ModeEnum.Reading;
			progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
			if (!backgroundOperation.Succeeded || backgroundOperation.Canceled)
			{
				return;
			}
			// The result is compared with 0, that is Error.Ok. NothingToDo, Canceled and Failed
			// all end the command. Only on Ok have the two fields been written.
			if (ChooseIEC61850ModelFile(backgroundOperation.SettingFile) != 0)
			{
				return;
			}
			backgroundOperation.ModelFile = mIecSelectedModel;
			backgroundOperation.GenerateConfiguredICD = mGenerateConfiguredICD;
			// RequestForDestiantionFile rewrites the worker's SettingFile path and name, so the
			// export run sees the chosen destination.
			if (RequestForDestiantionFile(backgroundOperation))
			{
				backgroundOperation.Mode = ExportSettingsFileToICDWorker.ModeEnum.Exporting;
				progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
				progressDialog.Dispose();
			}
		}

		/// <summary>
		/// Answers the same FileFolderOperation command as the log handler above, but only for
		/// ExtractAll on a folder with type id 2 and the IEC103 protocol. It also sets
		/// ConnectionSupportOutside, which the log handler leaves unset.
		/// </summary>
		[CommandHandler("FileFolderOperation")]
		public void OnFileFolderOperationDRExtractAll(object sender, EventArgs e)
		{
			if (e is not CommandEventArgs commandEventArgs)
			{
				return;
			}
			if (!(commandEventArgs.EventArguments is FolderOperationEventArgs folderOperationEventArgs))
			{
				return;
			}
			if (folderOperationEventArgs.Operation != FileFolderOperationEnum.ExtractAll || folderOperationEventArgs.Processed || folderOperationEventArgs.Reporter == null || folderOperationEventArgs.Folder == null || folderOperationEventArgs.Folder.TypedData == null || folderOperationEventArgs.Folder.TypedData.FolderTypeId != 2 || folderOperationEventArgs.Folder.TypedData.ProtocolType != (int)ProtocolTypeEnum.Iec103)
			{
				return;
			}
			folderOperationEventArgs.AddWorker(GetExtractIEC103DRWorker(folderOperationEventArgs.Folder));
			folderOperationEventArgs.ConnectionSupportOutside = true;
			folderOperationEventArgs.Processed = true;
		}

		/// <summary>
		/// Returns null when the folder has no device ancestor. Otherwise it returns a DR worker
		/// preset to ExtractAll, with the device's telegram directory and local data model path.
		/// </summary>
		private ExtractIEC103DRWorker GetExtractIEC103DRWorker(IFileFolderProxy folderProxy)
		{
			DataDevice firstParentByType = folderProxy.Data.GetFirstParentByType<DataDevice>();
			if (firstParentByType == null)
			{
				return null;
			}
			return new ExtractIEC103DRWorker(folderProxy.Path, base.DataFacade, firstParentByType, folderProxy, base.FilesManager, Document.Helper.GetTelegramDirectory(base.DataFacade, firstParentByType), Document.Helper.GetLocalDatamodelPath(base.DataFacade, firstParentByType))
			{
				WorkMode = DRWorkModeEnum.ExtractAll
			};
		}

		[CommandHandler("DeviceIEC103ExtractDisturbances")]
		public void OnDeviceExtractDisturbances(object sender, EventArgs e)
		{
			// The selected folder must sit directly under an IEC103 port. A folder nested deeper
			// has a folder as its parent, and then the command does nothing. A missing connection
			// shows an error, and a missing proxy ends the command silently.
			IElementProxy selectedElement = base.DataFacade.SelectedElement;
			if (selectedElement == null)
			{
				return;
			}
			if (!(selectedElement is IFileFolderProxy iFileFolderProxy))
			{
				return;
			}
			if (!(iFileFolderProxy.Data.Parent is DataDevicePort dataDevicePort))
			{
				return;
			}
			if (dataDevicePort.ProtocolType != (int)ProtocolTypeEnum.Iec103)
			{
				return;
			}
			DataDevice firstParentByType = dataDevicePort.GetFirstParentByType<DataDevice>();
			if (firstParentByType == null)
			{
				return;
			}
			DataConnection defaultConnection = dataDevicePort.DefaultConnection;
			if (defaultConnection == null)
			{
				IApplicationController applicationController = ServicesManager.Get<IApplicationController>();
				StudioMessageBox.Show(applicationController.GetActiveForm(), LanguageResources.GetString("PleaseDefineConnection"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
				return;
			}
			if (!base.DataFacade.Proxies.Contains(defaultConnection))
			{
				return;
			}
			IConnectionProxy iConnectionProxy = base.DataFacade.Proxies[defaultConnection] as IConnectionProxy;
			if (iConnectionProxy == null)
			{
				return;
			}
			using (TestConnectionWorker testConnectionWorker = new TestConnectionWorker(iConnectionProxy, base.DataFacade))
			{
				// The progress text is built with the invariant culture as the ConnectionTest
				// text, a space, the connection name in single quotes, and three dots.
				ProgressDialog.Create(LanguageResources.GetString("TestConnection"), string.Format(System.Globalization.CultureInfo.InvariantCulture, "{0} '{1}'...", LanguageResources.GetString("ConnectionTest"), defaultConnection.Name), testConnectionWorker, true).Start();
				if (!testConnectionWorker.Succeeded)
				{
					return;
				}
			}
			// After a successful test, the DR worker is not run by a progress dialog. It is handed
			// to the disturbance-records dialog, which gets its IEC103 format provider before
			// Start.
			using (ExtractIEC103DRWorker fileObject = new ExtractIEC103DRWorker(iFileFolderProxy.Path, base.DataFacade, firstParentByType, iFileFolderProxy, base.FilesManager, Document.Helper.GetTelegramDirectory(base.DataFacade, firstParentByType), Document.Helper.GetLocalDatamodelPath(base.DataFacade, firstParentByType)))
			{
				using DialogDisturbanceRecords dialogDisturbanceRecords = new DialogDisturbanceRecords(firstParentByType, false, fileObject, true, false, true);
				dialogDisturbanceRecords.FormatProvider = new IEC103DisturbanceFormatProvider();
				dialogDisturbanceRecords.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
			}
			// The modem connection is offered for hang-up only after the dialog and the worker
			// have been disposed. The failed-test path returns before this call.
			Studio.Data.Facade.Connection.RestrictedConnectionsManager.Instance.ModemConn.HangUpButAsk(iConnectionProxy);
		}

		[CommandHandler("CyclicReadOut")]
		public void OnCyclicReadOutEvent(object sender, EventArgs e)
		{
			IElementProxy selectedElement = base.DataFacade.SelectedElement;
			if (selectedElement == null)
			{
				return;
			}
			if (!(selectedElement is IFileProxy proxy))
			{
				return;
			}
			// Order: protocol check, then TestConnection, then DoCyclicReadOut. The boolean
			// returned by DoCyclicReadOut is ignored, so a failed readout produces no message from
			// this handler.
			if (proxy.TypedData.ProtocolType != (int)ProtocolTypeEnum.Iec103)
			{
				IApplicationController applicationController = ServicesManager.Get<IApplicationController>();
				StudioMessageBox.Show(applicationController.GetActiveForm(), LanguageResources.GetString("SelectedObjectDoNotSupport") + " " + LanguageResources.GetString("CyclicReadout"), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
			}
			else if (TestConnection(proxy))
			{
				DoCyclicReadOut(proxy);
			}
		}

		[CommandHandler("FileSaveInPrintFile")]
		public void OnSaveInPrintFile(object sender, EventArgs e)
		{
			// Both print-file commands share SaveInPrintFile and differ only in whether user notes
			// are added.
			SaveInPrintFile(addUserNotes: false);
		}

		[CommandHandler("FileSaveInPrintFileWithUserNotes")]
		public void OnSaveInPrintFileWithUserNotes(object sender, EventArgs e)
		{
			SaveInPrintFile(addUserNotes: true);
		}

		/// <summary>
		/// Returns true and shows an error when the file is open in an editor. Before that, it
		/// brings the editor to the front and puts the editor's caption above the message. Returns
		/// false when FilesManager or its OpenFiles map is missing, so a missing manager never
		/// blocks the import.
		/// </summary>
		private bool IsSettingsFileOpenOnMclImport(IFileProxy fileProxyContext)
		{
			if (base.FilesManager != null && base.FilesManager.OpenFiles != null && base.FilesManager.OpenFiles.ContainsKey(fileProxyContext))
			{
				StringBuilder stringBuilder = new StringBuilder();
				WinFormsUI.Docking.DockContent dockContent = base.FilesManager.OpenFiles[fileProxyContext] as WinFormsUI.Docking.DockContent;
				if (dockContent != null)
				{
					dockContent.Activate();
					stringBuilder.AppendLine(dockContent.Text);
					stringBuilder.AppendLine();
				}
				stringBuilder.Append(LanguageResources.GetString("FileIsOpen"));
				StudioMessageBox.Show(stringBuilder.ToString(), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
				return true;
			}
			return false;
		}

		[CommandHandler("FileUploadMenu")]
		public void OnFileUploadMenu(object sender, EventArgs e)
		{
			IElementProxy selectedElement = base.DataFacade.SelectedElement;
			if (selectedElement == null)
			{
				return;
			}
			if (!(selectedElement is IFileProxy fileProxy))
			{
				return;
			}
			// The file must be directly in a folder whose parent is a port: file, then folder,
			// then port. Any other layout ends the command silently.
			if (!(fileProxy.Data.Parent is DataFileFolder dataFileFolder))
			{
				return;
			}
			if (!(dataFileFolder.Parent is DataDevicePort dataDevicePort))
			{
				return;
			}
			// The missing-connection message comes before the protocol check, so a port of another
			// protocol without a connection also shows it.
			if (dataDevicePort.DefaultConnection == null)
			{
				IApplicationController applicationController = ServicesManager.Get<IApplicationController>();
				StudioMessageBox.Show(applicationController.GetActiveForm(), LanguageResources.GetString("NoConnectionDefined"), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
			}
			else
			{
				if (dataDevicePort.ProtocolType != (int)ProtocolTypeEnum.Iec103)
				{
					return;
				}
				// Only the extended platform's file-transfer ports (serial and SFTP) take the
				// extended-platform send, which has no guideline prompt. Every other port first shows
				// the send guidelines, which default to No.
				if (dataDevicePort.DefaultConnection.PortType != PortTypeEnum.SerialExtPlatform && dataDevicePort.DefaultConnection.PortType != PortTypeEnum.SFTPExtPlatform)
				{
					if (StudioMessageBox.Show(LanguageResources.GetString("SendDataModelGuidelines"), LanguageResources.GetString("Guidelines"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, (MessageBoxOptions)0) == DialogResult.Yes)
					{
						CallIec103FileUploadMenu(selectedElement, dataDevicePort);
					}
				}
				else
				{
					CallExtPlatformFileUploadMenu(selectedElement, dataDevicePort);
				}
			}
		}

		[CommandHandler("FileImportMCL")]
		public void OnImportMCLEvent(object sender, EventArgs e)
		{
			// Flow: find the port above the selected file, then its first child folder with type
			// id 9, then that folder's proxy. Refuse when the file is open or is not IEC103. Let
			// the user choose an MCL file in that folder, then run MCLImportWorker on the full
			// path and offer to open any notes file left afterwards.
			IElementProxy selectedElement = base.DataFacade.SelectedElement;
			if (selectedElement == null)
			{
				return;
			}
			if (!(selectedElement is IFileProxy iFileProxy))
			{
				return;
			}
			if (!(iFileProxy.TypedData.GetFirstParentByType<DataDevicePort>() is DataDevicePort dataDevicePort))
			{
				return;
			}
			DataFileFolder[] allChildrenByType = dataDevicePort.GetAllChildrenByType<DataFileFolder>();
			if (allChildrenByType == null)
			{
				return;
			}
			DataFileFolder dataFileFolder = null;
			DataFileFolder[] array = allChildrenByType;
			// Only the first child folder with type id 9 is used; any later one is ignored.
			foreach (DataFileFolder dataFileFolder2 in array)
			{
				if (dataFileFolder2 != null && dataFileFolder2.FolderTypeId == 9)
				{
					dataFileFolder = dataFileFolder2;
					break;
				}
			}
			if (dataFileFolder == null)
			{
				return;
			}
			if (!base.DataFacade.Proxies.Contains(dataFileFolder))
			{
				return;
			}
			IFileFolderProxy proxy = (IFileFolderProxy)base.DataFacade.Proxies[dataFileFolder];
			// The open-file check runs before the protocol check. An open file of another protocol
			// therefore reports "file is open" rather than "not supported".
			if (IsSettingsFileOpenOnMclImport(iFileProxy))
			{
				return;
			}
			if (iFileProxy.TypedData.ProtocolType != (int)ProtocolTypeEnum.Iec103)
			{
				IApplicationController applicationController = ServicesManager.Get<IApplicationController>();
				StudioMessageBox.Show(applicationController.GetActiveForm(), LanguageResources.GetString("SelectedObjectDoNotSupport") + " " + LanguageResources.GetString("MCLImport"), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				return;
			}
			Error error = Error.Ok;
			error = ChooseMCLModelFile(proxy);
			// NothingToDo gets a message here because the chooser shows none for that result.
			// Canceled ends the command silently.
			if (error == Error.NothingToDo)
			{
				StudioMessageBox.Show(LanguageResources.GetString("TheDeviceDoesNotContainAnMclFileToImport"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
			}
			if (error != 0)
			{
				return;
			}
			// Turns the chosen file name into a path under the folder. For example, a folder path
			// of C:\Data\MCL and a name of a.mcl give C:\Data\MCL\a.mcl.
			mIecSelectedModel = Path.Combine(proxy.Path, mIecSelectedModel);
			using MCLImportWorker mCLImportWorker = new MCLImportWorker(base.DataFacade, iFileProxy);
			ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("MCLImport") + "...", LanguageResources.GetString("PleaseWait") + "...", mCLImportWorker, false);
			mCLImportWorker.ModelFile = mIecSelectedModel;
			if (string.IsNullOrEmpty(mCLImportWorker.ModelFile))
			{
				return;
			}
			// Any earlier notes file is deleted before the import, so a file found afterwards was
			// written by this run. A failed deletion is swallowed.
			string path = Path.Combine(AIec103File.GetLogDir(), "mclprot.txt");
			try
			{
				if (!string.IsNullOrEmpty(path) && File.Exists(path))
				{
					File.Delete(path);
				}
			}
			catch
			{
			}
			progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
			progressDialog.Dispose();
			// Yes is the default button here, unlike the guideline prompts, which default to No.
			if (!string.IsNullOrEmpty(path) && File.Exists(path) && StudioMessageBox.Show(string.Format(LanguageResources.GetString("DuringTransmissionAFileNamedWithNotes"), Path.GetFileName(path)), LanguageResources.GetString("Question"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, (MessageBoxOptions)0) == DialogResult.Yes)
			{
				base.FilesManager.OpenTextFile(path, base.ExtenstionSites[KnownExtensionSites.DockPanel] as WinFormsUI.Docking.DockPanel);
			}
		}

		[CommandHandler("ReadDataModelIec103")]
		public void OnReadDataModelIec103Event(object sender, EventArgs e)
		{
			// Reading needs no prompt. Sending the data model and sending a customized bay both
			// first show the guidelines, with No as the default button.
			CallIec103DataModelReadingSending(DataModelsManagerWorker.WorkerMode.ReadingDataModel);
		}

		[CommandHandler("SendDataModelIec103")]
		public void OnSendDataModelIec103Event(object sender, EventArgs e)
		{
			if (StudioMessageBox.Show(LanguageResources.GetString("SendDataModelGuidelines"), LanguageResources.GetString("Guidelines"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, (MessageBoxOptions)0) == DialogResult.Yes)
			{
				CallIec103DataModelReadingSending(DataModelsManagerWorker.WorkerMode.SendingDataModel);
			}
		}

		[CommandHandler("SendCustomizedBayIec103")]
		public void OnSendCustomizedBayIec103Event(object sender, EventArgs e)
		{
			if (StudioMessageBox.Show(LanguageResources.GetString("SendDataModelGuidelines"), LanguageResources.GetString("Guidelines"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, (MessageBoxOptions)0) == DialogResult.Yes)
			{
				CallIec103SendCustomizedBay();
			}
		}

		[CommandHandler("LunchIECTextReplacement")]
		[Obsolete("'Device Text Editor (Px30)' should not be used anymore (see: Bug #4322).")]
		public void OnIECTextRepalcement(object sender, EventArgs args)
		{
			using Iec103DataModelsManager iec103DataModelsManager = new Iec103DataModelsManager();
			// If a text replacement has already started, ReplaceDataModelText is called with an
			// empty string and no file is asked for. Otherwise the user picks one existing file.
			// The dialog starts in the data model directory with a "g*.*" pattern pre-filled, when
			// that directory is known.
			if (iec103DataModelsManager.IsReplaceDataModelTextStarted())
			{
				iec103DataModelsManager.ReplaceDataModelText(string.Empty);
				return;
			}
			string dataModelDir = AIec103File.GetDataModelDir();
			using OpenFileDialog openFileDialog = new OpenFileDialog();
			if (!string.IsNullOrEmpty(dataModelDir))
			{
				openFileDialog.InitialDirectory = dataModelDir;
				string path = Path.Combine(dataModelDir, "g*.*");
				openFileDialog.FileName = path;
			}
			openFileDialog.RestoreDirectory = true;
			openFileDialog.CheckPathExists = true;
			openFileDialog.CheckFileExists = true;
			openFileDialog.Multiselect = false;
			if (openFileDialog.ShowDialog() == DialogResult.OK)
			{
				string fileName = openFileDialog.FileName;
				iec103DataModelsManager.ReplaceDataModelText(fileName);
			}
		}

		[CommandHandler("DeviceIEC103ImportSfd")]
		public void OnDeviceIEC103ImportSfd(object sender, EventArgs args)
		{
			IElementProxy selectedElement = base.DataFacade.SelectedElement;
			if (selectedElement == null)
			{
				return;
			}
			if (!(selectedElement is IFileFolderProxy iFileFolderProxy))
			{
				return;
			}
			StringBuilder stringBuilder = new StringBuilder();
			// The filter string built here is "SFD (*.sfd;*.??t)|*.sfd;*.??t|", then the localized
			// all-files label, then " (*.*)|*.*". FilterIndex 1 selects the first entry.
			stringBuilder.AppendFormat("{0} ({1})|{1}|", "SFD", "*.sfd;*.??t");
			stringBuilder.AppendFormat("{0} ({1})|{1}", LanguageResources.GetString("AllFiles"), "*.*");
			using (OpenFileDialog openFileDialog = new OpenFileDialog())
			{
				openFileDialog.Filter = stringBuilder.ToString();
				openFileDialog.FilterIndex = 1;
				openFileDialog.CheckFileExists = true;
				openFileDialog.CheckPathExists = true;
				openFileDialog.RestoreDirectory = true;
				if (openFileDialog.ShowDialog() != DialogResult.OK)
				{
					return;
				}
				// The model check runs only when the folder's grandparent is a device. The device
				// ModelId, with spaces removed, must equal the id read from the file header; for
				// example, "AB 12" becomes "AB12". On a mismatch the user may still continue, and
				// Yes is the default button.
				if (iFileFolderProxy.TypedData.Parent.Parent is DataDevice dataDevice)
				{
					string modelIdFromFileHeader = AIec103File.GetModelIdFromFileHeader(openFileDialog.FileName);
					if (!dataDevice.ModelId.Replace(" ", "").Equals(modelIdFromFileHeader))
					{
						string message = $"{LanguageResources.GetString("TheDeviceModelDoesNotMatchModelReadFromSFD")}{Environment.NewLine}{LanguageResources.GetString("DoYouWishToContinue")}";
						IApplicationController applicationController = ServicesManager.Get<IApplicationController>();
						if (StudioMessageBox.Show(applicationController.GetActiveForm(), message, LanguageResources.GetString("Warning"), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) != DialogResult.Yes)
						{
							return;
						}
					}
				}
				using ImportSfdFileWorker fileObject = new ImportSfdFileWorker(base.DataFacade, base.FilesManager, iFileFolderProxy, openFileDialog.FileName);
				// The last argument is the negation of DisplayConfirmationOfSuccessfulFileOp. The
				// BTC conversions, log extraction, IEC 61850 log extraction and the customized-bay
				// send use the same pattern.
				ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("AddingAFile") + "...", LanguageResources.GetString("PleaseWait") + "...", BackgroundChoiceButtons.YesNo, fileObject, !Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp);
				progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
				progressDialog.Dispose();
			}
		}

		[CommandHandler("BTCConvertToBinaryFile")]
		public void OnBTCConvertToBinaryFile(object sender, EventArgs args)
		{
			IElementProxy selectedElement = base.DataFacade.SelectedElement;
			DataDevice firstParentByType = selectedElement?.Data.GetFirstParentByType<DataDevice>();
			if (selectedElement == null)
			{
				return;
			}
			if (!(selectedElement is IFileProxy fileProxy))
			{
				return;
			}
			if (fileProxy.Data == null)
			{
				return;
			}
			IElementProxy proxy = null;
			// The parent of the selected file must have a folder proxy. That folder becomes the
			// conversion worker's target.
			if (base.DataFacade.Proxies.Contains(fileProxy.Data.Parent))
			{
				proxy = base.DataFacade.Proxies[fileProxy.Data.Parent];
			}
			if (proxy == null)
			{
				return;
			}
			if (!(proxy is IFileFolderProxy iFileFolderProxy))
			{
				return;
			}
			IFileConverter converter = null;
			// A converter constructor that throws ends the command silently. The two BTC handlers
			// differ only in the converter: hex-to-binary here, BTC-to-binary in the next one.
			try
			{
				converter = new Iec103ExtPlatformBTCFileConverterHexToBin();
			}
			catch (Exception)
			{
				return;
			}
			using ExtPlatformBTCConversionWorker extPlatformBTCConversionWorker = new ExtPlatformBTCConversionWorker(base.DataFacade, iFileFolderProxy, fileProxy, converter);
			ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("ConvertingToBinaryFile") + "...", LanguageResources.GetString("PleaseWait") + "...", BackgroundChoiceButtons.YesNo, extPlatformBTCConversionWorker, !Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp);
			progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
			progressDialog.Dispose();
		}

		[CommandHandler("BTCConvertBTCToBinaryFile")]
		public void OnBTCConvertBTCToBinaryFile(object sender, EventArgs args)
		{
			IElementProxy selectedElement = base.DataFacade.SelectedElement;
			selectedElement?.Data.GetFirstParentByType<DataDevice>();
			if (selectedElement == null)
			{
				return;
			}
			if (!(selectedElement is IFileProxy fileProxy))
			{
				return;
			}
			if (fileProxy.Data == null)
			{
				return;
			}
			IElementProxy proxy = null;
			if (base.DataFacade.Proxies.Contains(fileProxy.Data.Parent))
			{
				proxy = base.DataFacade.Proxies[fileProxy.Data.Parent];
			}
			if (proxy == null)
			{
				return;
			}
			if (!(proxy is IFileFolderProxy iFileFolderProxy))
			{
				return;
			}
			IFileConverter converter = null;
			try
			{
				converter = new Iec103ExtPlatformBTCFileConverterBtcToBin();
			}
			catch (Exception)
			{
				return;
			}
			using ExtPlatformBTCConversionWorker extPlatformBTCConversionWorker = new ExtPlatformBTCConversionWorker(base.DataFacade, iFileFolderProxy, fileProxy, converter);
			ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("ConvertingToBinaryFile") + "...", LanguageResources.GetString("PleaseWait") + "...", BackgroundChoiceButtons.YesNo, extPlatformBTCConversionWorker, !Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp);
			progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
			progressDialog.Dispose();
		}

		[CommandHandler("Iec103ExtendedPlatformExtractDefaultFiles")]
		public void Iec103ExtendedPlatformExtractDefaultFiles(object sender, EventArgs e)
		{
			// The two extract-files handlers differ only in the download mode they pass on.
			Iec103ExtendedPlatformExtractFiles(ExtPlatformDownloadMode.Default);
		}

		[CommandHandler("Iec103ExtendedPlatformExtractCustomizedFiles")]
		public void Iec103ExtendedPlatformExtractCustomizedFiles(object sender, EventArgs e)
		{
			Iec103ExtendedPlatformExtractFiles(ExtPlatformDownloadMode.Custom);
		}

		private void Iec103ExtendedPlatformExtractFiles(ExtPlatformDownloadMode mode)
		{
			IElementProxy selectedElement = base.DataFacade.SelectedElement;
			if (selectedElement == null)
			{
				return;
			}
			// The selection must itself be a device proxy. That proxy, not one looked up for the
			// resolved device, is what the download dialog receives. After this check, device and
			// port are resolved the same way as in SendFirmware.
			if (!(selectedElement is IDeviceProxy proxy))
			{
				return;
			}
			DataDevice dataDevice = selectedElement.Data as DataDevice;
			if (dataDevice == null)
			{
				dataDevice = selectedElement.Data.GetFirstParentByType<DataDevice>();
			}
			DataDevice[] array = null;
			if (dataDevice == null)
			{
				array = selectedElement.Data.GetAllChildrenByType<DataDevice>();
			}
			if (dataDevice == null && (array == null || array.GetLength(0) < 1))
			{
				IApplicationController applicationController = ServicesManager.Get<IApplicationController>();
				StudioMessageBox.Show(applicationController.GetActiveForm(), LanguageResources.GetString("SelectedElementDoesNotContainDevices"), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
			}
			else
			{
				if (dataDevice == null)
				{
					return;
				}
				_ = base.DataFacade.Proxies[dataDevice];
				DataDevicePort dataDevicePort = selectedElement.Data as DataDevicePort;
				if (dataDevicePort == null)
				{
					dataDevicePort = dataDevice.DefaultPort;
				}
				if (dataDevicePort == null)
				{
					IApplicationController applicationController2 = ServicesManager.Get<IApplicationController>();
					StudioMessageBox.Show(applicationController2.GetActiveForm(), LanguageResources.GetString("PleaseConfigureAtLeastOneDeviceInterface"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
					return;
				}
				DataConnection defaultConnection = dataDevicePort.DefaultConnection;
				if (defaultConnection == null)
				{
					IApplicationController applicationController3 = ServicesManager.Get<IApplicationController>();
					StudioMessageBox.Show(applicationController3.GetActiveForm(), LanguageResources.GetString("PleaseDefineConnection"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
					return;
				}
				if (!base.DataFacade.Proxies.Contains(defaultConnection))
				{
					return;
				}
				IConnectionProxy connection = base.DataFacade.Proxies[defaultConnection] as IConnectionProxy;
				if (connection == null)
				{
					return;
				}
				// File-transfer mode is required, and it is checked before the connection test, so
				// a device without it never opens a connection.
				if (!dataDevice.AllowFileTransferModeOperations)
				{
					IApplicationController applicationController4 = ServicesManager.Get<IApplicationController>();
					StudioMessageBox.Show(applicationController4.GetActiveForm(), LanguageResources.GetString("FunctionalityAvailableForPx30ExtendedPlatformConnectionsOnly"), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
					return;
				}
				using (TestConnectionWorker testConnectionWorker = new TestConnectionWorker(connection, base.DataFacade, true))
				{
					ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("TestConnection"), LanguageResources.GetString("ConnectionTest") + " '" + defaultConnection.Name + "'...", testConnectionWorker, true);
					progressDialog.Start();
					progressDialog.Dispose();
					if (!testConnectionWorker.Succeeded)
					{
						return;
					}
				}
				DialogDeviceDownloadExtPlatform dialogDeviceDownloadExtPlatform = new DialogDeviceDownloadExtPlatform(base.DataFacade, proxy, connection, base.FilesManager, mode);
				dialogDeviceDownloadExtPlatform.ShowDialog();
			}
		}

		[CommandHandler("CyclicSubstationScan")]
		public void OnCyclicSubstationScan(object sender, CommandEventArgs args)
		{
			IElementProxy selectedElement = base.DataFacade.SelectedElement;
			if (selectedElement == null)
			{
				return;
			}
			List<DataDevice> list = new List<DataDevice>();
			DataDevice dataDevice = selectedElement.Data as DataDevice;
			if (dataDevice == null)
			{
				// For a selection that is not a device, this collects the S30 devices it covers
				// and counts those without a default connection. If every collected device lacks
				// one, the command stops with an error. If only some do, a warning is shown and
				// the scan still opens with all of them; for example, 3 devices with 1 unconnected
				// give a warning and a list of 3. With no S30 devices at all, the count is 0, no
				// message appears, and the dialog opens with an empty list.
				list = GetMiCOMS30Devices(selectedElement, out var devicesCountWithoutConnection);
				if (devicesCountWithoutConnection > 0)
				{
					if (devicesCountWithoutConnection == list.Count)
					{
						IApplicationController applicationController = ServicesManager.Get<IApplicationController>();
						StudioMessageBox.Show(applicationController.GetActiveForm(), $"{LanguageResources.GetString("SelectedElementDoesNotContainAccessibleDevicesWithDefinedConnection")}.\r\n{LanguageResources.GetString("PleaseDefineConnectionOrChangeAccessSettings")}.", LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
						return;
					}
					IApplicationController applicationController2 = ServicesManager.Get<IApplicationController>();
					StudioMessageBox.Show(applicationController2.GetActiveForm(), $"{LanguageResources.GetString("SelectedElementContainsDevicesWithoutDefinedConnection")}.\r\n{LanguageResources.GetString("PleaseDefineConnection")}.", LanguageResources.GetString("Warning"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				}
			}
			else
			{
				// When a device itself is selected, it is added without checking that it is an S30
				// device. A device without a default port gets the same message as one without a
				// connection.
				if (dataDevice.DefaultPort == null || dataDevice.DefaultPort.DefaultConnection == null)
				{
					IApplicationController applicationController3 = ServicesManager.Get<IApplicationController>();
					StudioMessageBox.Show(applicationController3.GetActiveForm(), LanguageResources.GetString("PleaseDefineConnection"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
					return;
				}
				list.Add(dataDevice);
			}
			CyclicSubstationScanDialog cyclicSubstationScanDialog = new CyclicSubstationScanDialog(base.DataFacade, list);
			cyclicSubstationScanDialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm());
		}

		/// <summary>
		/// A device proxy yields at most that one device. Any other proxy has all of its descendant
		/// devices scanned. Only devices whose IsS30Device is true are returned. The out count
		/// covers just the returned devices whose default port has no default connection, so it
		/// never exceeds the list size.
		/// </summary>
		private List<DataDevice> GetMiCOMS30Devices(IElementProxy proxy, out int devicesCountWithoutConnection)
		{
			List<DataDevice> list = new List<DataDevice>();
			devicesCountWithoutConnection = 0;
			if (proxy is IDeviceProxy iDeviceProxy)
			{
				if (iDeviceProxy.Data != null)
				{
					DataDevice dataDevice = iDeviceProxy.Data as DataDevice;
					if (dataDevice != null && dataDevice.IsS30Device)
					{
						list.Add(dataDevice);
						if (dataDevice.DefaultPort.DefaultConnection == null)
						{
							devicesCountWithoutConnection++;
						}
					}
				}
				return list;
			}
			DataDevice[] allChildrenByType = proxy.Data.GetAllChildrenByType<DataDevice>();
			if (allChildrenByType == null || allChildrenByType.GetLength(0) < 1)
			{
				return list;
			}
			DataDevice[] array = allChildrenByType;
			foreach (DataDevice dataDevice2 in array)
			{
				if (dataDevice2.IsS30Device)
				{
					list.Add(dataDevice2);
					if (dataDevice2.DefaultPort.DefaultConnection == null)
					{
						devicesCountWithoutConnection++;
					}
				}
			}
			return list;
		}

		[CommandHandler("ExtractIEC61850Log")]
		public void OnExtractIEC61850Log(object sender, EventArgs args)
		{
			// Needs a selected IEC103 folder with a device above it. No connection test runs here;
			// the worker gets the device and the folder.
			if (!(base.DataFacade.SelectedElement is IFileFolderProxy iFileFolderProxy))
			{
				return;
			}
			if (iFileFolderProxy.TypedData.ProtocolType != (int)ProtocolTypeEnum.Iec103)
			{
				return;
			}
			DataDevice firstParentByType = iFileFolderProxy.Data.GetFirstParentByType<DataDevice>();
			if (firstParentByType == null)
			{
				return;
			}
			using Iec103ExtractIEC61850LogWorker backgroundOperation = new Iec103ExtractIEC61850LogWorker(base.DataFacade, firstParentByType, iFileFolderProxy);
			ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("ExtractLog"), LanguageResources.GetString("ExtractLog"), backgroundOperation, !Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp);
			progressDialog.Start();
			progressDialog.Dispose();
		}

		/// <summary>
		/// Proposes the settings file's own folder and name with the extension changed to icd. For
		/// example, C:\Data and relay.x3v give C:\Data\relay.icd. If building that path throws, the
		/// dialog opens without a name. On OK the worker's SettingFile path and name are
		/// overwritten with the chosen file. Every other dialog result gives false.
		/// </summary>
		private bool RequestForDestiantionFile(ExportSettingsFileToICDWorker worker)
		{
			bool result = false;
			if (worker == null)
			{
				return result;
			}
			SaveFileDialog saveFileDialog = new SaveFileDialog();
			saveFileDialog.Filter = $"{LanguageResources.GetString("ICDFiles")} (*.icd)|*.icd|{LanguageResources.GetString("AllFiles")} (*.*)|*.*";
			saveFileDialog.FilterIndex = 0;
			string text = string.Empty;
			try
			{
				text = Path.ChangeExtension(Path.Combine(worker.SettingFile.FilePath, worker.SettingFile.FileName), "icd");
			}
			catch
			{
			}
			if (!string.IsNullOrEmpty(text))
			{
				saveFileDialog.FileName = text;
			}
			switch (saveFileDialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()))
			{
			case DialogResult.OK:
				worker.SettingFile.FilePath = Path.GetDirectoryName(saveFileDialog.FileName);
				worker.SettingFile.FileName = Path.GetFileName(saveFileDialog.FileName);
				result = true;
				break;
			case DialogResult.Cancel:
				result = false;
				break;
			}
			return result;
		}

		/// <summary>
		/// Asks the settings file for its ICD model names. With none, it warns, releases the file's
		/// descriptor and returns NothingToDo. Otherwise the chosen model and the configured-ICD
		/// flag are written to the fields only on OK. Cancel returns Canceled, and any other dialog
		/// result returns Failed, with the fields left unchanged.
		/// </summary>
		private Error ChooseIEC61850ModelFile(AIec103File settingFile)
		{
			Error result = Error.Ok;
			List<string> iCDModelsList = settingFile.GetICDModelsList();
			if (iCDModelsList.Count < 1)
			{
				StudioMessageBox.Show(LanguageResources.GetString("UnableToFindMatchingBinaryIECExport"), LanguageResources.GetString("ExportICD"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				settingFile.ReleaseDescriptor();
				return Error.NothingToDo;
			}
			DialogExportICD dialogExportICD = new DialogExportICD();
			dialogExportICD.Models = iCDModelsList;
			switch (dialogExportICD.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()))
			{
			case DialogResult.OK:
				mIecSelectedModel = dialogExportICD.SelectedModel;
				mGenerateConfiguredICD = dialogExportICD.GenerateConfiguredICD;
				result = Error.Ok;
				break;
			case DialogResult.Cancel:
				result = Error.Canceled;
				break;
			default:
				result = Error.Failed;
				break;
			}
			return result;
		}

		/// <summary>
		/// Returns NothingToDo for a null folder, for a folder without typed data, for a type id
		/// other than 9, or when no file could be listed. Every file in the folder with a
		/// registered proxy is listed. A file is marked NotVerified when its proxy is not
		/// IValidable or reports IsSupported as false. flag stays true only when no file is marked.
		/// </summary>
		private Error ChooseMCLModelFile(IFileFolderProxy folderProxy)
		{
			if (folderProxy == null)
			{
				return Error.NothingToDo;
			}
			DataFileFolder typedData = folderProxy.TypedData;
			if (typedData == null)
			{
				return Error.NothingToDo;
			}
			if (typedData.FolderTypeId != 9)
			{
				return Error.NothingToDo;
			}
			bool flag = true;
			IDictionary<string, string> dictionary = new Dictionary<string, string>();
			foreach (IElement element in typedData.Elements)
			{
				DataFile dataFile = element as DataFile;
				if (dataFile != null && base.DataFacade.Proxies.Contains(dataFile))
				{
					IFileProxy iFileProxy = (IFileProxy)base.DataFacade.Proxies[dataFile];
					bool flag2 = false;
					if (iFileProxy is IValidable validable)
					{
						flag2 = validable.IsSupported;
					}
					string text = string.Empty;
					if (!flag2)
					{
						flag = false;
						text = LanguageResources.GetString("NotVerified");
					}
					// Entries are keyed by proxy name. A second file with the same name makes Add
					// throw an ArgumentException.
					dictionary.Add(iFileProxy.Name, text);
				}
			}
			if (dictionary.Count == 0)
			{
				return Error.NothingToDo;
			}
			DialogTextItemSelection dialogTextItemSelection = new DialogTextItemSelection("SelectFile", "PleaseSelectAMclFileThenClick");
			dialogTextItemSelection.ColumnHeadersVisible = false;
			dialogTextItemSelection.MultiSelect = false;
			dialogTextItemSelection.AddColumn("File", DataGridViewAutoSizeColumnMode.Fill, readOnly: true);
			// The second column is read-only exactly when at least one file is unverified, because
			// !flag is passed as its read-only argument.
			dialogTextItemSelection.AddColumn("TemplateVerified", DataGridViewAutoSizeColumnMode.AllCells, !flag);
			foreach (KeyValuePair<string, string> item in dictionary)
			{
				string[] array = new string[2] { item.Key, item.Value };
				dialogTextItemSelection.AddElement(array);
			}
			// The selection is shown again until the user picks an unmarked file, which returns
			// Ok, or cancels, which returns Canceled. Picking a marked file shows a hint to
			// convert the MCL file first, then the list again.
			while (dialogTextItemSelection.ShowDialog() != DialogResult.Cancel)
			{
				// This is written on every pass, so after a Cancel it still holds the last
				// rejected pick. The caller ignores it then, because the result is not Ok.
				mIecSelectedModel = dialogTextItemSelection.SelectedElement;
				if (!string.IsNullOrEmpty(dictionary[mIecSelectedModel]))
				{
					StudioMessageBox.Show($"{LanguageResources.GetString("SelectedFileMayNotBeCompatibleWithTheIED")}.{Environment.NewLine}" + string.Format(LanguageResources.GetString("PleaseFirstUseContextMenuOption") + ".", LanguageResources.GetString("ConvertMCLFile"), LanguageResources.GetString("MCLImport")), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
				}
				else
				{
					return Error.Ok;
				}
			}
			return Error.Canceled;
		}

		private void DoExtractDisturbances(DataDevice device, IFileFolderProxy folderProxy)
		{
			AIec103DRFile aIec103DRFile = new AIec103DRFile();
			aIec103DRFile.Type = device.Type;
			aIec103DRFile.Model = device.Model;
			aIec103DRFile.Language = device.Language;
			aIec103DRFile.FilePath = folderProxy.Path;
			aIec103DRFile.FileName = DateTime.Now.ToString(format: "yyyy-MM-dd HH.mm.ss");
			if (aIec103DRFile.Download() == 0)
			{
				try
				{
					base.DataFacade.MainContainer.Insert(new DataFile(-1L, aIec103DRFile.FileName + ".cfg", "", folderProxy.Data), folderProxy.Data);
				}
				catch (Exception ex)
				{
					StudioMessageBox.Show($"{LanguageResources.GetString("Error")}: {ex.Message}", LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
				}
			}
			aIec103DRFile.Dispose();
		}

		/// <summary>
		/// Owns records: every exit taken before the worker exists disposes it. One worker instance
		/// then runs twice. The first run, in ExtractLogFilesList mode, fills records with the
		/// available logs; the second run, in ExtractFile mode, extracts the chosen one. With at
		/// least one log the user must pick one, and cancelling finishes the worker's progress and
		/// stops. With zero logs no choice is offered and extraction goes ahead with no index set.
		/// </summary>
		private void DoExtractRecords(AIec103LogFile records, string fileNamePrecedessor)
		{
			IElementProxy selectedElement = base.DataFacade.SelectedElement;
			if (selectedElement == null)
			{
				records.Dispose();
				return;
			}
			if (!(selectedElement is IFileFolderProxy iFileFolderProxy))
			{
				records.Dispose();
				return;
			}
			DataDevice firstParentByType = iFileFolderProxy.Data.GetFirstParentByType<DataDevice>();
			if (firstParentByType == null)
			{
				records.Dispose();
				return;
			}
			if (!records.IsSupported(firstParentByType, Document.Helper.GetLocalDatamodelPath(base.DataFacade, firstParentByType)))
			{
				IApplicationController applicationController = ServicesManager.Get<IApplicationController>();
				StudioMessageBox.Show(applicationController.GetActiveForm(), LanguageResources.GetString("NotSupported"), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				records.Dispose();
				return;
			}
			using ExtractIEC103EventsWorker backgroundOperation = new ExtractIEC103EventsWorker(iFileFolderProxy.Path, base.DataFacade, iFileFolderProxy, records, fileNamePrecedessor, Document.Helper.GetTelegramDirectory(base.DataFacade, firstParentByType));
			backgroundOperation.AsyncOperation = ExtractIEC103EventsWorker.OperationType.ExtractLogFilesList;
			using (ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("ExtractingLogRecordsFromDevice"), LanguageResources.GetString("PleaseWait"), BackgroundChoiceButtons.Cancel, backgroundOperation, true, false, true, false))
			{
				progressDialog.Start();
			}
			if (!backgroundOperation.Succeeded)
			{
				return;
			}
			bool flag = false;
			int logsCount = records.LogsCount;
			if (logsCount > 0)
			{
				using (SelectElementDialog selectElementDialog = new SelectElementDialog(LanguageResources.GetString("LogSelection")))
				{
					for (int i = 0; i < logsCount; i++)
					{
						selectElementDialog.AddElement(records.GetLogInfo(i));
					}
					if (selectElementDialog.ShowDialog() == DialogResult.OK)
					{
						backgroundOperation.SetLogFileIndexToDownload(selectElementDialog.SelectedIndex);
						backgroundOperation.CreateFileName(selectElementDialog.SelectedItem);
					}
					else
					{
						flag = true;
						backgroundOperation.FinishFileExtractionProgress();
					}
				}
			}
			if (flag)
			{
				return;
			}
			// The comment is optional. If the comment dialog is not confirmed, extraction still
			// runs, only without a user comment.
			using (UserCommentDialog userCommentDialog = new UserCommentDialog(false, UserCommentDialog.FileType.DrWithoutOscilloFunction, null))
			{
				if (userCommentDialog.ShowDialog() == DialogResult.OK)
				{
					backgroundOperation.SetUserComment(userCommentDialog.UserComment);
				}
			}
			backgroundOperation.AsyncOperation = ExtractIEC103EventsWorker.OperationType.ExtractFile;
			using (ProgressDialog progressDialog2 = ProgressDialog.Create(LanguageResources.GetString("ExtractingLogRecordsFromDevice"), LanguageResources.GetString("PleaseWait"), backgroundOperation, !Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp))
			{
				progressDialog2.Start();
			}
			// Each result element that is an IDatabaseElement is inserted into the main container
			// under the folder's data. Any other element type is skipped.
			if (backgroundOperation.Succeeded && backgroundOperation.ResultElements != null)
			{
				IList<IElement> resultElements = backgroundOperation.ResultElements;
				foreach (IElement element in resultElements)
				{
					IDatabaseElement databaseElement = element as IDatabaseElement;
					if (databaseElement != null)
					{
						base.DataFacade.MainContainer.Insert(databaseElement, iFileFolderProxy.Data);
					}
				}
			}
		}

		/// <summary>
		/// Expects the file to sit in a folder directly under an IEC103 port: file, then folder,
		/// then port. Any structural mismatch returns false without a message. Only a port without
		/// a default connection gets an error message. The worker uses the two-argument
		/// constructor.
		/// </summary>
		private bool TestConnection(IFileProxy proxy)
		{
			if (proxy == null || proxy.Data == null || proxy.Data.Parent == null)
			{
				return false;
			}
			if (!(proxy.Data.Parent.Parent is DataDevicePort dataDevicePort))
			{
				return false;
			}
			if (dataDevicePort.ProtocolType != (int)ProtocolTypeEnum.Iec103)
			{
				return false;
			}
			DataConnection defaultConnection = dataDevicePort.DefaultConnection;
			if (defaultConnection == null)
			{
				IApplicationController applicationController = ServicesManager.Get<IApplicationController>();
				StudioMessageBox.Show(applicationController.GetActiveForm(), LanguageResources.GetString("PleaseDefineConnection"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
				return false;
			}
			if (!base.DataFacade.Proxies.Contains(defaultConnection))
			{
				return false;
			}
			IConnectionProxy connectionProxy = base.DataFacade.Proxies[defaultConnection] as IConnectionProxy;
			if (connectionProxy == null)
			{
				return false;
			}
			using (TestConnectionWorker testConnectionWorker = new TestConnectionWorker(connectionProxy, base.DataFacade))
			{
				ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("TestConnection"), LanguageResources.GetString("ConnectionTest") + " '" + defaultConnection.Name + "'...", testConnectionWorker, true);
				progressDialog.Start();
				progressDialog.Dispose();
				if (!testConnectionWorker.Succeeded)
				{
					return false;
				}
			}
			return true;
		}

		private void SaveInPrintFile(bool addUserNotes)
		{
			IElementProxy selectedElement = base.DataFacade.SelectedElement;
			if (selectedElement == null)
			{
				return;
			}
			if (!(selectedElement is IFileProxy iFileProxy))
			{
				return;
			}
			if (iFileProxy.TypedData.ProtocolType != (int)ProtocolTypeEnum.Iec103)
			{
				IApplicationController applicationController = ServicesManager.Get<IApplicationController>();
				StudioMessageBox.Show(applicationController.GetActiveForm(), LanguageResources.GetString("SelectedObjectDoNotSupport") + " " + LanguageResources.GetString("SaveInPrintFile"), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				return;
			}
			// Proposes the data name with its extension changed to txt; for example, relay.x3v
			// becomes relay.txt.
			string fileName = Path.ChangeExtension(iFileProxy.Data.Name, "txt");
			SaveFileDialog saveFileDialog = new SaveFileDialog();
			saveFileDialog.Filter = $"{LanguageResources.GetString("PrintFile")} (*.txt)|*.txt";
			saveFileDialog.FilterIndex = 0;
			saveFileDialog.RestoreDirectory = true;
			saveFileDialog.CheckPathExists = true;
			saveFileDialog.OverwritePrompt = true;
			saveFileDialog.FileName = fileName;
			saveFileDialog.AddExtension = true;
			saveFileDialog.DefaultExt = "txt";
			if (saveFileDialog.ShowDialog() != DialogResult.OK)
			{
				return;
			}
			fileName = saveFileDialog.FileName;
			// The check is case-sensitive, so a chosen "Out.TXT" becomes "Out.TXT.txt". A name
			// without an extension gets ".txt" appended.
			if (!saveFileDialog.FileName.EndsWith(".txt"))
			{
				fileName += ".txt";
			}
			using SaveInPrintFileWorker backgroundOperation = new SaveInPrintFileWorker(iFileProxy, fileName, base.FilesManager, base.ExtenstionSites[KnownExtensionSites.DockPanel] as WinFormsUI.Docking.DockPanel, addUserNotes);
			ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("SaveInPrintFile") + "...", LanguageResources.GetString("PleaseWait") + "...", backgroundOperation, true, false);
			progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
			progressDialog.Dispose();
		}

		/// <summary>
		/// Sends one file, the selected file's path, through the extended-platform worker for the
		/// port's device. It stops silently when the port has no device ancestor, when the
		/// connection has no proxy, or when the selection is not a file proxy. The
		/// missing-connection check repeats the one OnFileUploadMenu makes before calling here.
		/// </summary>
		private void CallExtPlatformFileUploadMenu(IElementProxy proxy, DataDevicePort devicePort)
		{
			DataDevice firstParentByType = devicePort.GetFirstParentByType<DataDevice>();
			if (firstParentByType == null)
			{
				return;
			}
			DataConnection defaultConnection = devicePort.DefaultConnection;
			if (defaultConnection == null)
			{
				IApplicationController applicationController = ServicesManager.Get<IApplicationController>();
				StudioMessageBox.Show(applicationController.GetActiveForm(), LanguageResources.GetString("NoConnectionDefined"), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				return;
			}
			if (!base.DataFacade.Proxies.Contains(defaultConnection))
			{
				return;
			}
			IConnectionProxy proxy2 = base.DataFacade.Proxies[defaultConnection] as IConnectionProxy;
			if (proxy2 == null)
			{
				return;
			}
			if (!(proxy is IFileProxy fileProxy))
			{
				return;
			}
			List<string> list = new List<string>();
			list.Add(fileProxy.Path);
			using ExtPlatformSendFilesWorker backgroundOperation = new ExtPlatformSendFilesWorker(proxy2, firstParentByType, base.DataFacade, list);
			using ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("SendingFile") + "...", LanguageResources.GetString("PleaseWait") + "...", backgroundOperation, false);
			progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
		}

		private void CallIec103FileUploadMenu(IElementProxy proxy, DataDevicePort devicePort)
		{
			if (devicePort.GetFirstParentByType<DataDevice>() == null)
			{
				return;
			}
			DataConnection defaultConnection = devicePort.DefaultConnection;
			if (defaultConnection == null)
			{
				IApplicationController applicationController = ServicesManager.Get<IApplicationController>();
				StudioMessageBox.Show(applicationController.GetActiveForm(), LanguageResources.GetString("NoConnectionDefined"), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
			}
			else
			{
				if (!base.DataFacade.Proxies.Contains(defaultConnection))
				{
					return;
				}
				IConnectionProxy connectionProxy = base.DataFacade.Proxies[defaultConnection] as IConnectionProxy;
				if (connectionProxy == null)
				{
					return;
				}
				using DataModelsManagerWorker dataModelsManagerWorker = new DataModelsManagerWorker(base.DataFacade, connectionProxy);
				string text = string.Empty;
				dataModelsManagerWorker.Mode = DataModelsManagerWorker.WorkerMode.SendingMTEFile;
				if (dataModelsManagerWorker.SettingFile != null)
				{
					if (dataModelsManagerWorker.SettingFile.FilePath.Equals(string.Empty))
					{
						// The folder is the proxy path with the proxy name removed. For example,
						// C:\Data\x.mte minus "x.mte" gives "C:\Data\".
						dataModelsManagerWorker.SettingFile.FilePath = ((proxy as IFileProxy).Path.Replace(proxy.Name, string.Empty));
					}
					if (dataModelsManagerWorker.SettingFile.FileName.Equals(string.Empty))
					{
						dataModelsManagerWorker.SettingFile.FileName = proxy.Name;
					}
				}
				text = LanguageResources.GetString("SendingFile");
				dataModelsManagerWorker.ForceSend = false;
				using ProgressDialog progressDialog = ProgressDialog.Create(text + "...", LanguageResources.GetString("PleaseWait") + "...", dataModelsManagerWorker, false);
				progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
			}
		}

		/// <summary>
		/// Opens the settings file through OpeningSettingsFileWorker inside a progress dialog. It
		/// then calls CyclicReadout directly on the resulting AIec103File, outside any progress
		/// dialog. Returns true only when the worker succeeded, the file is an opened AIec103File,
		/// and the readout returns 0.
		/// </summary>
		private bool DoCyclicReadOut(IFileProxy proxy)
		{
			using (OpeningSettingsFileWorker openingSettingsFileWorker = new OpeningSettingsFileWorker(base.DataFacade, proxy))
			{
				ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("OpeningSettingsFile"), LanguageResources.GetString("OpeningSettingsFile") + " '" + proxy.Name + "'...", openingSettingsFileWorker, true);
				progressDialog.Start();
				progressDialog.Dispose();
				if (!openingSettingsFileWorker.Succeeded)
				{
					return false;
				}
				if (!(openingSettingsFileWorker.SettingFile is AIec103File aIec103File))
				{
					return false;
				}
				if (!aIec103File.IsOpened())
				{
					return false;
				}
				AIec103File.Error error = aIec103File.CyclicReadout();
				if (error != 0)
				{
					return false;
				}
				return true;
			}
		}

		private void CallIec103SendCustomizedBay()
		{
			// Requires a selected file proxy with data. No protocol or connection check runs here;
			// the worker gets the data facade and the file.
			if (!(base.DataFacade.SelectedElement is IFileProxy iFileProxy) || iFileProxy.Data == null)
			{
				return;
			}
			using IEC103SendCustomizedBayWorker backgroundOperation = new IEC103SendCustomizedBayWorker(base.DataFacade, iFileProxy);
			ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("SendingFile"), LanguageResources.GetString("PleaseWait"), backgroundOperation, !Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp);
			progressDialog.Start();
			progressDialog.Dispose();
		}

		/// <summary>
		/// The target folder defaults to the IEC103 driver's DataModelDirectory. For reading, the
		/// user may pick a custom folder. Yes followed by a chosen folder replaces the default and
		/// clears flag. Yes followed by a cancelled folder dialog, or No, keeps the default. Cancel
		/// stops the command. Sending always uses the default folder.
		/// </summary>
		private void CallIec103DataModelReadingSending(DataModelsManagerWorker.WorkerMode workerMode)
		{
			IElementProxy selectedElement = base.DataFacade.SelectedElement;
			if (selectedElement == null)
			{
				return;
			}
			if (!(selectedElement is IDeviceProxy deviceProxy))
			{
				return;
			}
			if (deviceProxy.TypedData.ProtocolType != (int)ProtocolTypeEnum.Iec103)
			{
				IApplicationController applicationController = ServicesManager.Get<IApplicationController>();
				// The "not supported" message names ReadDataModel in both read and send modes.
				StudioMessageBox.Show(applicationController.GetActiveForm(), LanguageResources.GetString("SelectedObjectDoNotSupport") + " " + LanguageResources.GetString("ReadDataModel"), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				return;
			}
			IConnectionProxy defaultConnectionProxy = GetDefaultConnectionProxy(deviceProxy);
			if (defaultConnectionProxy == null)
			{
				return;
			}
			IDriverManager driverManager = null;
			string text = null;
			bool flag = true;
			driverManager = base.DataFacade.Drivers.GetManager((int)ProtocolTypeEnum.Iec103);
			if (driverManager == null)
			{
				return;
			}
			text = driverManager.DataModelDirectory;
			if (workerMode == DataModelsManagerWorker.WorkerMode.ReadingDataModel)
			{
				IApplicationController applicationController2 = ServicesManager.Get<IApplicationController>();
				DialogResult dialogResult = StudioMessageBox.Show(applicationController2.GetActiveForm(), LanguageResources.GetString("DoYouWantToDownloadDatamodelToCustomFolder"), LanguageResources.GetString("Question"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
				if (dialogResult == DialogResult.Yes)
				{
					FolderBrowserDialog folderBrowserDialog = new FolderBrowserDialog();
					if (folderBrowserDialog.ShowDialog() == DialogResult.OK)
					{
						text = folderBrowserDialog.SelectedPath;
						flag = false;
					}
				}
				else if (dialogResult == DialogResult.Cancel)
				{
					return;
				}
			}
			if (string.IsNullOrEmpty(text))
			{
				return;
			}
			// A missing target folder is created. If creation throws, an error naming the folder
			// is shown and the command ends.
			if (!Directory.Exists(text))
			{
				try
				{
					Directory.CreateDirectory(text);
				}
				catch
				{
					IApplicationController applicationController3 = ServicesManager.Get<IApplicationController>();
					StudioMessageBox.Show(applicationController3.GetActiveForm(), string.Format(LanguageResources.GetString("UnableToSaveDataModelFileInDirectory"), text), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
					return;
				}
			}
			using DataModelsManagerWorker dataModelsManagerWorker = new DataModelsManagerWorker(base.DataFacade, defaultConnectionProxy);
			string empty = string.Empty;
			switch (workerMode)
			{
			case DataModelsManagerWorker.WorkerMode.ReadingDataModel:
				empty = LanguageResources.GetString("ReadDataModel");
				dataModelsManagerWorker.DataModelFolder = text;
				if (string.IsNullOrEmpty(dataModelsManagerWorker.DataModelFolder))
				{
					IApplicationController applicationController4 = ServicesManager.Get<IApplicationController>();
					StudioMessageBox.Show(applicationController4.GetActiveForm(), LanguageResources.GetString("OperationAborted"), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
					return;
				}
				break;
			case DataModelsManagerWorker.WorkerMode.SendingDataModel:
				empty = LanguageResources.GetString("SendDataModel");
				// Sending leaves DataModelFolder unset on the worker; only reading assigns it.
				dataModelsManagerWorker.ForceSend = false;
				break;
			default:
				return;
			}
			using ProgressDialog progressDialog = ProgressDialog.Create(empty + "...", LanguageResources.GetString("PleaseWait") + "...", dataModelsManagerWorker, false);
			// Mode is set after Create and before Start. Any mode other than reading or sending
			// has already returned in the switch.
			dataModelsManagerWorker.Mode = workerMode;
			progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
			// The restart notice appears only after a successful, uncancelled read into the
			// default folder (flag still true). A read into a custom folder gets no notice.
			if (dataModelsManagerWorker.Succeeded && !dataModelsManagerWorker.Canceled && workerMode == DataModelsManagerWorker.WorkerMode.ReadingDataModel && flag)
			{
				IApplicationController applicationController5 = ServicesManager.Get<IApplicationController>();
				StudioMessageBox.Show(applicationController5.GetActiveForm(), LanguageResources.GetString("ChangesToDataModelsWillOnlyBeEffectiveAfterS1StudioIsRestartedPleaseRestartStudio"), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
			}
		}

		/// <summary>
		/// The out value stays null unless a device, a port and a default connection are all found.
		/// Device: the selection, or else its nearest device ancestor. Port: the selection when it
		/// is a port, or else the device's default port. Each missing step shows its own message,
		/// except when devices exist only below the selection; that case returns silently.
		/// </summary>
		private void GetDefaultDataConnection(out DataConnection dataConnection)
		{
			dataConnection = null;
			IElementProxy selectedElement = base.DataFacade.SelectedElement;
			if (selectedElement == null)
			{
				return;
			}
			DataDevice dataDevice = selectedElement.Data as DataDevice;
			if (dataDevice == null)
			{
				dataDevice = selectedElement.Data.GetFirstParentByType<DataDevice>();
			}
			DataDevice[] array = null;
			if (dataDevice == null)
			{
				array = selectedElement.Data.GetAllChildrenByType<DataDevice>();
			}
			if (dataDevice == null && (array == null || array.GetLength(0) < 1))
			{
				IApplicationController applicationController = ServicesManager.Get<IApplicationController>();
				StudioMessageBox.Show(applicationController.GetActiveForm(), LanguageResources.GetString("SelectedElementDoesNotContainDevices"), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
			}
			else
			{
				if (dataDevice == null)
				{
					return;
				}
				_ = base.DataFacade.Proxies[dataDevice];
				DataDevicePort dataDevicePort = selectedElement.Data as DataDevicePort;
				if (dataDevicePort == null)
				{
					dataDevicePort = dataDevice.DefaultPort;
				}
				if (dataDevicePort == null)
				{
					IApplicationController applicationController2 = ServicesManager.Get<IApplicationController>();
					StudioMessageBox.Show(applicationController2.GetActiveForm(), LanguageResources.GetString("PleaseConfigureAtLeastOneDeviceInterface"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
				}
				else
				{
					dataConnection = dataDevicePort.DefaultConnection;
					if (dataConnection == null)
					{
						IApplicationController applicationController3 = ServicesManager.Get<IApplicationController>();
						StudioMessageBox.Show(applicationController3.GetActiveForm(), LanguageResources.GetString("PleaseDefineConnection"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
					}
				}
			}
		}

		private void GetDefaultConnectionProxy(out IConnectionProxy connectionProxy)
		{
			connectionProxy = null;
			GetDefaultDataConnection(out DataConnection dataConnection);
			// The proxy lookup comes on top of GetDefaultDataConnection. A connection without a
			// registered proxy leaves the out value null, with no message of its own.
			if (dataConnection != null && base.DataFacade.Proxies.Contains(dataConnection))
			{
				connectionProxy = (IConnectionProxy)base.DataFacade.Proxies[dataConnection];
			}
		}

		/// <summary>
		/// Always uses the device's default port, never a selected port. A missing port or
		/// connection is reported with the NoPortDefined and NoConnectionDefined information
		/// messages, not the error messages the selection-based lookup uses.
		/// </summary>
		private IConnectionProxy GetDefaultConnectionProxy(IDeviceProxy proxy)
		{
			if (proxy == null || proxy.Data == null)
			{
				return null;
			}
			DataDevicePort defaultPort = proxy.TypedData.DefaultPort;
			if (defaultPort == null)
			{
				IApplicationController applicationController = ServicesManager.Get<IApplicationController>();
				StudioMessageBox.Show(applicationController.GetActiveForm(), LanguageResources.GetString("NoPortDefined"), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				return null;
			}
			DataConnection defaultConnection = defaultPort.DefaultConnection;
			if (defaultConnection == null)
			{
				IApplicationController applicationController2 = ServicesManager.Get<IApplicationController>();
				StudioMessageBox.Show(applicationController2.GetActiveForm(), LanguageResources.GetString("NoConnectionDefined"), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				return null;
			}
			if (!base.DataFacade.Proxies.Contains(defaultConnection))
			{
				return null;
			}
			return (IConnectionProxy)base.DataFacade.Proxies[defaultConnection];
		}

		private IConnectionProxy GetDefaultConnectionProxy(IFileFolderProxy folderProxy)
		{
			if (folderProxy == null)
			{
				return null;
			}
			if (!(folderProxy.Data.Parent is DataDevicePort dataDevicePort))
			{
				return null;
			}
			DataConnection defaultConnection = dataDevicePort.DefaultConnection;
			if (defaultConnection == null)
			{
				IApplicationController applicationController = ServicesManager.Get<IApplicationController>();
				StudioMessageBox.Show(applicationController.GetActiveForm(), LanguageResources.GetString("PleaseDefineConnection"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
				return null;
			}
			if (!base.DataFacade.Proxies.Contains(defaultConnection))
			{
				return null;
			}
			return base.DataFacade.Proxies[defaultConnection] as IConnectionProxy;
		}

		private string RequestForDestiantionFolder()
		{
			string result = string.Empty;
			using FolderBrowserDialog folderBrowserDialog = new FolderBrowserDialog();
			folderBrowserDialog.Description = LanguageResources.GetString("SelectFolderWhereYouWandToStoreDataModel");
			folderBrowserDialog.ShowNewFolderButton = true;
			if (folderBrowserDialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK)
			{
				result = folderBrowserDialog.SelectedPath;
			}
			return result;
		}
	}
}
