using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Events;
using Studio.Infrastructure;
using Studio.MsgBox;
using Studio.View.Controls.Dialog;
using Studio.View.Library.Module;
using Studio.View.Module.Device.Workers;

namespace Studio.View.Module.Device
{
	/// <summary>
	/// The device commands of the system tree menus: add a device, send to and extract from the
	/// device (run through the protocol modules' FileFolderOperation handlers), set the default port,
	/// disassociate a device and bind devices to templates.
	/// </summary>
	public class DeviceModule : AbstractViewModule
	{
		/// <summary>
		/// Folder types that hold a device's configuration.
		/// </summary>
		private static readonly FileFolderEnum[] ConfigurationFolders =
		{
			FileFolderEnum.Settings, FileFolderEnum.PSL, FileFolderEnum.Menu, FileFolderEnum.DNP, FileFolderEnum.BTC,
			FileFolderEnum.IEC61850, FileFolderEnum.IEC61850Ed2
		};

		/// <summary>
		/// Folder types that hold what a device recorded.
		/// </summary>
		private static readonly FileFolderEnum[] RecordFolders =
		{
			FileFolderEnum.DR, FileFolderEnum.Events, FileFolderEnum.Log, FileFolderEnum.DisturbanceRecords,
			FileFolderEnum.InnerDisturbanceRecords, FileFolderEnum.DailyLogs
		};

		public override string Name
		{
			get { return "DeviceModule"; }
		}

		protected override void OnInstall()
		{
		}

		protected override void OnUninstall()
		{
		}

		#region Add device

		[CommandHandler("NodeAddDevice")]
		public void OnNodeAddDevice(object sender, EventArgs e)
		{
			IElementProxy selected = DataFacade.SelectedElement;
			if (selected == null)
			{
				return;
			}

			using (DeviceWizard.DeviceWizard wizard = new DeviceWizard.DeviceWizard(DataFacade))
			{
				if (wizard.ShowDialog(ApplicationController.GetActiveForm()) != DialogResult.OK)
				{
					return;
				}

				DataDevice device = new DataDevice(-1, wizard.DeviceProtocolType, wizard.DeviceName, wizard.DeviceDescription, wizard.DeviceType,
					wizard.DeviceModel, wizard.DeviceModelId, wizard.DeviceIssue, wizard.DeviceLanguage, wizard.DeviceDataModel,
					string.Empty, string.Empty, string.Empty, string.Empty, selected.Data);
				using (DeviceOperationWorker worker = new DeviceOperationWorker(DataFacade, device, null, DeviceOperationWorker.DeviceOperation.AddDevice))
				{
					using (ProgressDialog dlg = ProgressDialog.Create(LanguageResources.GetString("NewDevice"),
						string.Format("{0}...", LanguageResources.GetString("AddingADevice")), worker, true))
					{
						dlg.Start();
					}
				}
			}
		}

		#endregion

		#region Send and extract

		[CommandHandler("DeviceUpload")]
		public void OnDeviceUpload(object sender, EventArgs e)
		{
			RunFolderOperations(FileFolderOperationEnum.Send, ConfigurationFolders, LanguageResources.GetString("Send"));
		}

		[CommandHandler("DeviceDownload")]
		public void OnDeviceDownload(object sender, EventArgs e)
		{
			List<FileFolderEnum> all = new List<FileFolderEnum>(ConfigurationFolders);
			all.AddRange(RecordFolders);
			RunFolderOperations(FileFolderOperationEnum.ExtractAll, all.ToArray(), LanguageResources.GetString("Extract"));
		}

		[CommandHandler("DeviceDownloadAllConfigs")]
		public void OnDeviceDownloadAllConfigs(object sender, EventArgs e)
		{
			RunFolderOperations(FileFolderOperationEnum.ExtractAll, ConfigurationFolders, LanguageResources.GetString("Extract"));
		}

		[CommandHandler("DeviceDownloadAllRecords")]
		public void OnDeviceDownloadAllRecords(object sender, EventArgs e)
		{
			RunFolderOperations(FileFolderOperationEnum.ExtractAll, RecordFolders, LanguageResources.GetString("Extract"));
		}

		/// <summary>
		/// Offers each folder of the given types below the selection (or the selected folder itself)
		/// to the FileFolderOperation handlers; the workers they hand back run one after another.
		/// </summary>
		private void RunFolderOperations(FileFolderOperationEnum operation, FileFolderEnum[] folderTypes, string title)
		{
			IElementProxy selected = DataFacade.SelectedElement;
			if (selected == null || selected.Data == null)
			{
				return;
			}

			OperationReporter reporter = new OperationReporter();
			List<IBackgroundOperation> workers = new List<IBackgroundOperation>();
			foreach (IFileFolderProxy folder in GetFolders(selected.Data, folderTypes))
			{
				FolderOperationEventArgs args = new FolderOperationEventArgs(folder, operation, reporter);
				CommandManager.GetCommand("FileFolderOperation").Execute(this, args);
				if (args.Processed)
				{
					workers.AddRange(args.Workers);
				}
			}

			if (workers.Count == 0)
			{
				StudioMessageBox.Show(LanguageResources.GetString("OperationNotSupported"), title, MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}

			foreach (IBackgroundOperation worker in workers)
			{
				using (ProgressDialog dlg = ProgressDialog.Create(title, string.Format("{0}...", title), worker, true))
				{
					dlg.Start();
				}
				IDisposable disposable = worker as IDisposable;
				if (disposable != null)
				{
					disposable.Dispose();
				}
				if (worker.Canceled)
				{
					reporter.OperationCanceled = true;
					break;
				}
			}
		}

		private List<IFileFolderProxy> GetFolders(IElement element, FileFolderEnum[] folderTypes)
		{
			List<DataFileFolder> folders = new List<DataFileFolder>();
			DataFileFolder selectedFolder = element as DataFileFolder;
			if (selectedFolder != null)
			{
				folders.Add(selectedFolder);
			}
			folders.AddRange(element.GetAllChildrenByType<DataFileFolder>());

			List<IFileFolderProxy> result = new List<IFileFolderProxy>();
			foreach (DataFileFolder folder in folders)
			{
				if (Array.IndexOf(folderTypes, (FileFolderEnum)folder.FolderTypeId) < 0 || !DataFacade.Proxies.Contains(folder))
				{
					continue;
				}
				IFileFolderProxy proxy = DataFacade.Proxies[folder] as IFileFolderProxy;
				if (proxy != null)
				{
					result.Add(proxy);
				}
			}
			return result;
		}

		#endregion

		#region Ports and devices

		/// <summary>
		/// Supervises the selected device: connects over its default connection, loads its driver's
		/// command control and shows it in the supervision dialog.
		/// </summary>
		[CommandHandler("DeviceControl2")]
		public void OnDeviceControl2(object sender, EventArgs e)
		{
			IElementProxy proxy = DataFacade.SelectedElement;
			DataDevice device = proxy == null ? null : proxy.Data as DataDevice;
			if (device == null)
			{
				return;
			}

			string title = LanguageResources.GetString("SuperviseDevice");
			using (DeviceControlWorker worker = new DeviceControlWorker(DataFacade, device))
			{
				using (ProgressDialog dlg = ProgressDialog.Create(title, string.Format("{0}...", title), worker, true))
				{
					if (!dlg.Start() || worker.CommandControl == null)
					{
						return;
					}
				}
				using (DeviceControlDialog dialog = new DeviceControlDialog(device.Name, worker.CommandControl))
				{
					dialog.ShowDialog(ApplicationController.GetActiveForm());
				}
			}
		}

		[CommandHandler("NodeSetDefaultPort")]
		public void OnNodeSetDefaultPort(object sender, EventArgs e)
		{
			IElementProxy proxy = DataFacade.SelectedElement;
			DataDevicePort port = proxy == null ? null : proxy.Data as DataDevicePort;
			if (port == null || port.Parent == null)
			{
				return;
			}

			IHasDefault ports = port.Parent.Elements as IHasDefault;
			if (ports == null)
			{
				return;
			}
			DataFacade.MainContainer.ChangeDefaultElement(ports.DefaultElement, port);
		}

		[CommandHandler("DisassociateDevice")]
		public void OnDisassociateDevice(object sender, EventArgs e)
		{
			IDeviceProxy device = DataFacade.SelectedElement as IDeviceProxy;
			if (device == null)
			{
				return;
			}

			if (StudioMessageBox.Show(LanguageResources.GetString("AreYouSureYouWantToContinue"), LanguageResources.GetString("Disassociate"),
				MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
			{
				return;
			}
			device.Disassociate();
		}

		#endregion

		#region Templates

		/// <summary>
		/// For a template: choose the devices bound to it. For another device: choose the template it
		/// is bound to (none unbinds it). A binding is the template's IdTemplate on the device.
		/// </summary>
		[CommandHandler("TemplateManagement")]
		public void OnTemplateManagement(object sender, EventArgs e)
		{
			IElementProxy proxy = DataFacade.SelectedElement;
			DataDevice device = proxy == null ? null : proxy.Data as DataDevice;
			if (device == null || device.Storage == null)
			{
				return;
			}

			List<DataDevice> candidates = new List<DataDevice>();
			foreach (DataDevice other in device.Storage.GetAllChildrenByType<DataDevice>())
			{
				if (other != device && other.IsTemplate != device.IsTemplate)
				{
					candidates.Add(other);
				}
			}

			string title = device.IsTemplate ? LanguageResources.GetString("ManageDeviceBinding") : LanguageResources.GetString("BindToTemplateDevice");
			Predicate<DataDevice> isBound = other => device.IsTemplate ? IsBound(other, device) : IsBound(device, other);
			using (DeviceBindingDialog dialog = new DeviceBindingDialog(title, candidates, isBound, !device.IsTemplate))
			{
				if (dialog.ShowDialog(ApplicationController.GetActiveForm()) != DialogResult.OK)
				{
					return;
				}

				List<DataDevice> chosen = dialog.CheckedDevices;
				if (device.IsTemplate)
				{
					foreach (DataDevice other in candidates)
					{
						if (chosen.Contains(other) != IsBound(other, device))
						{
							SetTemplate(other, chosen.Contains(other) ? device.IdTemplate : null);
						}
					}
				}
				else
				{
					string idTemplate = chosen.Count > 0 ? chosen[0].IdTemplate : null;
					if (idTemplate != device.IdTemplate)
					{
						SetTemplate(device, idTemplate);
					}
				}
			}
		}

		/// <summary>
		/// Merges the settings tagged as template in the selected template's default settings files
		/// into the default settings file of the same folder type of each device bound to it.
		/// </summary>
		[CommandHandler("PropagateTemplateFiles")]
		public void OnPropagateTemplateFiles(object sender, EventArgs e)
		{
			IElementProxy proxy = DataFacade.SelectedElement;
			DataDevice template = proxy == null ? null : proxy.Data as DataDevice;
			if (template == null || !template.IsTemplate || template.Storage == null)
			{
				return;
			}

			List<KeyValuePair<DataFile, DataFile>> files = new List<KeyValuePair<DataFile, DataFile>>();
			foreach (DataFile source in GetDefaultSettingsFiles(template))
			{
				foreach (DataDevice device in template.Storage.GetAllChildrenByType<DataDevice>())
				{
					if (device.IsTemplate || !IsBound(device, template))
					{
						continue;
					}
					foreach (DataFile target in GetDefaultSettingsFiles(device))
					{
						if (target.GetFirstParentByType<DataFileFolder>().FolderTypeId == source.GetFirstParentByType<DataFileFolder>().FolderTypeId)
						{
							files.Add(new KeyValuePair<DataFile, DataFile>(source, target));
						}
					}
				}
			}

			string title = LanguageResources.GetString("PropagateTemplates");
			if (files.Count == 0)
			{
				StudioMessageBox.Show(LanguageResources.GetString("NothingToCopy"), title, MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			using (PropagateTemplateFilesWorker worker = new PropagateTemplateFilesWorker(new SettingsTemplateMerger(DataFacade, FilesManager), files))
			{
				using (ProgressDialog dlg = ProgressDialog.Create(title, string.Format("{0}...", title), worker, true))
				{
					dlg.Start();
				}
			}
		}

		/// <summary>
		/// The device's default settings files that have a proxy (those the merger can open).
		/// </summary>
		private DataFile[] GetDefaultSettingsFiles(DataDevice device)
		{
			return Array.FindAll(device.GetAllChildrenByType<DataFile>(), file => file.IsDefault && file.DataFileType == DataFileType.SettingsFile
				&& file.GetFirstParentByType<DataFileFolder>() != null && DataFacade.Proxies.Contains(file));
		}

		private static bool IsBound(DataDevice device, DataDevice template)
		{
			return !string.IsNullOrEmpty(template.IdTemplate) && template.IdTemplate == device.IdTemplate;
		}

		private void SetTemplate(DataDevice device, string idTemplate)
		{
			IElement original = ((ICloneable)device).Clone() as IElement;
			device.IdTemplate = idTemplate;
			DataFacade.MainContainer.Update(original, device);
		}

		#endregion
	}
}
