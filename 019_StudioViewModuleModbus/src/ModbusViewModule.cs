using System.Reflection;
using System.Windows.Forms;
using Studio.Data.Facade;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Library.Container;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Events;
using Studio.Data.Security;
using Studio.Infrastructure;
using Studio.View.Controls.Dialog;
using Studio.View.Library.Classes;
using Studio.View.Library.Module;
using Studio.View.Library.Properties;
using Studio.View.Module.Document.Disturbances;
using Studio.View.Module.General;
using Studio.View.Module.Modbus.Documents;
using Studio.View.Module.Modbus.Documents.Disturbances;
using Studio.View.Module.Modbus.Documents.Events;
using Studio.View.Module.Modbus.Documents.Readout;
using Studio.View.Module.Modbus.Documents.Compare;
using Studio.View.Module.Modbus.Dialogs;
using Melrovex.Globalization;
using Studio.MsgBox;

namespace Studio.View.Module.Modbus
{
	/// <summary>
	/// Installs the Modbus tree helpers, document editors and command handlers into the
	/// workstation.
	/// </summary>
	public class ModbusViewModule : AbstractViewModule
	{
		/// <summary>
		/// Chargement du module
		/// </summary>
		protected override void OnInstall()
		{
			// Installation des modules de gestion des noeuds dans l'arbre a gauche
			InstallNodeHelpers();
			// Installation des composants servant aux internal editors
			InstallInternalEditors();
		}

		/// <summary>
		/// Destruction du module
		/// </summary>
		protected override void OnUninstall()
		{
		}

		#region Implementation ---------------------
		/// <summary>
		/// R√©cup√®re le nom de la librairie
		/// </summary>
		public override string Name
		{
			get
			{
				return "ModbusViewModule";
			}
		}

		/// <summary>
		/// Registers the editors and binds them to the .set, .eve and .mea file types for protocol
		/// 2. InstallFileType can return null, and in that case the editor stays registered but is
		/// tied to no file type.
		/// </summary>
		private void InstallInternalEditors()
		{
			IFileEditor editor = new FileInternalEditorWithLanguage<ModbusSettingsDocument>(@"Studio Modbus S&R Editor");
			FilesManager.Editors.Add(editor);
			IFileEditor eveeditor = new FileInternalEditor<ModbusEventsDocument>(@"Studio Modbus Events Viewer");
			FilesManager.Editors.Add(eveeditor);
			FileType fileType = FilesManager.InstallFileType(@".set", 2, @"Modbus Settings File");
			if (fileType != null)
				fileType.RelatedEditors.Add(editor);
			fileType = FilesManager.InstallFileType(@".eve", 2, @"Events File");
			if (fileType != null)
				fileType.RelatedEditors.Add(eveeditor);

			// Readout
			IFileEditor readOuteditor = new FileInternalEditor<ModbusReadoutDocument>(@"Studio Modbus Measurements Editor");
			FilesManager.Editors.Add(readOuteditor);
			fileType = FilesManager.InstallFileType(@".mea", 2, @"Modbus Measurements File");
			if (fileType != null)
				fileType.RelatedEditors.Add(readOuteditor);

			// Comparison of .set files for protocol 2 opens a ModbusCompareDocument.
			FilesManager.Comparators.Add(new GenericFileComparator<ModbusCompareDocument>(@".set", 2));
		}

		/// <summary>
		/// Installation des NodeHelpers (gestion des noeuds dans l'arbre a gauche)
		/// </summary>
		/// <returns></returns>
		private void InstallNodeHelpers()
		{
			// The node helpers are added to the General view module. If that module is not loaded,
			// no Modbus tree nodes get helpers.
			if (ViewModulesCollection.Instance.Contains("Studio.View.Module.General.ViewModule"))
			{
				General.ViewModule mod = ViewModulesCollection.Instance["Studio.View.Module.General.ViewModule"] as General.ViewModule;
				if (mod != null)
				{
					mod.NodeHelpers.Add(new ModbusDeviceNodeHelper());
					mod.NodeHelpers.Add(new ModbusDevicePortNodeHelper());
					mod.NodeHelpers.Add(new ModbusSettingsFolderNodeHelper());
					mod.NodeHelpers.Add(new ModbusReadoutFolderNodeHelper());
					mod.NodeHelpers.Add(new ModbusEventsFolderNodeHelper());
					mod.NodeHelpers.Add(new ModbusDRFolderNodeHelper());
				}
			}
		}
		#endregion

		#region Dispatch of commands -------------------------------------------

		/// <summary>
		/// Handler of extract disturbances
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		[CommandHandler(@"DeviceModbusExtractDisturbances")]
		public void OnDeviceExtractDisturbances(object sender, System.EventArgs e)
		{
			IElementProxy elementProxy = DataFacade.SelectedElement;
			if (elementProxy == null)
				return;
			IFileFolderProxy fileFolderProxy = elementProxy as IFileFolderProxy;
			if (fileFolderProxy == null)
				return;
			DataDevicePort devicePort = fileFolderProxy.Data.Parent as DataDevicePort;
			if (devicePort == null)
				return;
			// Only Modbus ports (protocol type 2) are handled; other protocols are left to their
			// own modules.
			if (devicePort.ProtocolType != 2)
				return;
			DataDevice device = devicePort.GetFirstParentByType<DataDevice>();
			if (device == null)
				return;
			DataConnection connection = devicePort.DefaultConnection;
			if (connection == null)
			{
				StudioMessageBox.Show(
					ServicesManager.Get<IApplicationController>().GetActiveForm(),
					LanguageResources.GetString("PleaseDefineConnection"),
					LanguageResources.GetString("Error"),
					MessageBoxButtons.OK,
					MessageBoxIcon.Error);
				return;
			}
			if (!DataFacade.Proxies.Contains(connection))
				return;
			IConnectionProxy cProxy = (IConnectionProxy)DataFacade.Proxies[connection];
			if (cProxy == null)
				return;
			// Open the connection
			using (TestConnectionWorker cWorker = new TestConnectionWorker(cProxy, DataFacade, false))
			{
				ProgressDialog progress = ProgressDialog.Create(
					LanguageResources.GetString("TestConnection"),
					string.Format(@"{0} '{1}'...", LanguageResources.GetString("ConnectionTest"), connection.Name),
					cWorker,
					true);
				progress.Start();
				progress.Dispose();
				if (!((BackgroundOperation)cWorker).Succeeded)
				{
					if(cProxy != null)
					{
						cProxy.Close();
					}
					return;
				}
			}
			// Create DR extraction worker
			using (ExtractModbusDRWorker worker = new ExtractModbusDRWorker(fileFolderProxy.Path, DataFacade, device, fileFolderProxy, FilesManager))
			{
				// Creation de la boite de dialog permettant l'extraction des enregistrements
				using (ModbusDialogDisturbanceRecords dlg = new ModbusDialogDisturbanceRecords(device, true, worker))
				{
					dlg.FormatProvider = new ModbusDisturbanceFormatProvider();
					dlg.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
				}
			}
			// Close the connection
			if(cProxy != null)
			{
				cProxy.Close();
			}
		}
		
		/// <summary>
		/// Handler for subfolder creation
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		[CommandHandler(@"FileFolderOperation")]
		public void OnFileFolderOperationDRExtractAll(object sender, System.EventArgs e)
		{
			CommandEventArgs args = e as CommandEventArgs;
			if (args == null)
				return;
			FolderOperationEventArgs eventArgs = args.EventArguments as FolderOperationEventArgs;
			if (eventArgs == null)
				return;
			// Treat this operation
			if (eventArgs.Operation != FileFolderOperationEnum.extractDR
				|| eventArgs.Processed == true
				|| eventArgs.Reporter == null
				|| eventArgs.Folder == null
				|| eventArgs.Folder.TypedData == null
				|| eventArgs.Folder.TypedData.FolderTypeId != 2
				|| eventArgs.Folder.TypedData.ProtocolType != 2)
				return;
			// Ajout du worker d'extraction des fichiers Disturbance
			eventArgs.AddWorker(GetExtractModbusDRWorker(eventArgs.Folder));
			// Le dossier interogera la connexion
			eventArgs.ConnectionSupportOutside = true;
			// Command does not the management of progression
			eventArgs.SupportProgress = false;
			// On signale que la gestion de cette op√©ration est assur√©e
			eventArgs.Processed = true;
		}

		/// <summary>
		/// Builds the ExtractWorker for the DR
		/// </summary>
		/// <param name="folderProxy">Folder for the extraction</param>
		/// <returns>Returns the extraction worker for DR</returns>
		private ExtractModbusDRWorker GetExtractModbusDRWorker( IFileFolderProxy folderProxy)
		{
			// Recuperation du device et de son modele courrant
			DataDevice device = folderProxy.Data.GetFirstParentByType<DataDevice>();
			// Returns null when the folder is not under a device.
			if (device == null)
				return null;
			// Creation du Worker pour l'extraction
			return new ExtractModbusDRWorker(folderProxy.Path, DataFacade, device, folderProxy, FilesManager)
			{
				WorkMode = DRWorkModeEnum.Silent
			};
		}
		
		/// <summary>
		/// Handler of extract events
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		[CommandHandler(@"DeviceModbusExtractEvents")]
		public void OnDeviceExtractEvents(object sender, System.EventArgs e)
		{
			// R√©cup√©ration du dossier cible
			IFileFolderProxy fileFolderProxy = DataFacade.SelectedElement as IFileFolderProxy;
			// Also shows an error box when the port has no default connection.
			var cProxy	= FindDefaultConnection(fileFolderProxy);
			if (fileFolderProxy == null || cProxy == null)
				return;
			// Cr√©ation du worker pour l'extraction des fichiers
			using (ExtractEventsWorker worker = new ExtractEventsWorker(fileFolderProxy.Path, DataFacade, fileFolderProxy, ExtractEventsWorker.ExtractEventsAction.EXTRACT_EVENTS))
			{
				// Cr√©ation de la boite d'avancement
				ProgressDialog progress = ProgressDialog.Create(
					LanguageResources.GetString("Extract"),
					LanguageResources.GetString("ExtractingEventsFromDevice"),
					worker, !Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp);
				// Lancement du worker d'extraction
				progress.Start();
				// Ajout des fichiers cr√©√©s dans le dossier
				if (worker.ResultElements != null)
				{
					foreach (IElement element in worker.ResultElements)
					{
						DataFile dataFile = element as DataFile;
						if (dataFile == null)
							continue;
						// Only files that were actually written to disk are inserted under the
						// target folder.
						if (System.IO.File.Exists(FileSystemAdapter.GetPath(dataFile)))
							DataFacade.MainContainer.Insert(dataFile, fileFolderProxy.Data);
					}
				}
				progress.Dispose();
			}
		}
		/// <summary>
		/// Returns the proxy of the port's default connection, or null if the folder is not under a
		/// port, if no proxy is registered, or if the user was told that no connection is defined.
		/// </summary>
		IConnectionProxy FindDefaultConnection(IFileFolderProxy folderProxy)
		{
			if (folderProxy == null)
				return null;
			DataDevicePort devicePort = folderProxy.Data.Parent as DataDevicePort;
			if (devicePort == null)
				return null;
			DataConnection connection = devicePort.DefaultConnection;
			if (connection == null)
			{
				StudioMessageBox.Show(
					ServicesManager.Get<IApplicationController>().GetActiveForm(),
					LanguageResources.GetString("PleaseDefineConnection"),
					LanguageResources.GetString("Error"),
					MessageBoxButtons.OK,
					MessageBoxIcon.Error);
				return null;
			}
			if (!DataFacade.Proxies.Contains(connection))
				return null;
			return DataFacade.Proxies[connection] as IConnectionProxy;
		}

		/// <summary>
		/// Handler for file conversion
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		[CommandHandler(@"FileModbusConvertSettingsFile")]
		public void OnConvertSettingsFile(object sender, System.EventArgs e)
		{
			// R√©cup√©ration du dossier cible
			IFileProxy fileProxy = DataFacade.SelectedElement as IFileProxy;
			if (fileProxy == null)
				return;
			// Le fichier est du mod√®le courrant
			if (fileProxy.TypedData.ProtocolType != 2)
				return;
			DialogConvertSettingsFile form = new Dialogs.DialogConvertSettingsFile(fileProxy);
			form.ShowDialog();
		}

		#endregion
	}
}
