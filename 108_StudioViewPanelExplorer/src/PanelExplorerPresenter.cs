/*
 * Keeps the explorer tree view in step with the data facade and runs the explorer's copy, cut,
 * paste and display-option commands. Copy, copy-as-template and cut each store one marker in
 * DataFacade.ContextElements and remove the other two, so a later paste finds a single source. The
 * mMove flag is shared state between the command handlers, PasteElement and the insert handler.
 * Paste terminates open serial connections, asks before closing open ethernet ones, then runs a
 * copy worker inside a progress dialog. Container and storage events update the tree only after
 * the facade reports it is initialized.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Melrovex.Common;
using Studio.Data.Facade;
using Studio.Data.Facade.Connection;
using Studio.Data.Facade.Context.CommonContexts;
using Studio.Data.Facade.Workers;
using Studio.Data.Facade.Workers.CopyElementWorkers;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Model.Events;
using Studio.Data.Security;
using Studio.Infrastructure;
using Studio.MsgBox;
using Studio.Security;
using Studio.Settings.Properties;
using Studio.View.Library;
using Studio.View.Module.General;
using Studio.View.Module.General.TLV;
using Studio.View.Controls.Dialog;

using Melrovex.Globalization;

namespace Studio.View.Panel.Explorer
{
	public class PanelExplorerPresenter : GenericPresenter<IPanelExplorerView>
	{
		/// <summary>
		/// Set false by the copy commands and true by cut, then overwritten with PasteElement's
		/// move argument; OnPasteElement passes it on, and OnAfterInsert reads it to refresh logon
		/// proxies for moved devices.
		/// </summary>
		private bool mMove;

		/// <summary>
		/// StorageLoading and StorageUnloading share one handler that only shows progress; the
		/// matching Loaded and Unloaded handlers restore the view state afterwards.
		/// </summary>
		public PanelExplorerPresenter(IPanelExplorerView view)
			: base(view)
		{
			DataFacade.Initialized += OnDataFacadeInitialized;
			DataFacade.SelectionChanged += OnSelectionChanged;
			DataFacade.ElementNeedsRefresh += OnAfterRefresh;
			DataFacade.MainContainer.ElementDeleted += OnAfterDelete;
			DataFacade.MainContainer.ElementUpdated += OnAfterUpdate;
			DataFacade.MainContainer.ElementInserted += OnAfterInsert;
			DataFacade.MainContainer.StorageLoading += OnStorageLUOperation;
			DataFacade.MainContainer.StorageUnloading += OnStorageLUOperation;
			DataFacade.MainContainer.StorageLoaded += OnStorageLoaded;
			DataFacade.MainContainer.StorageUnloaded += OnStorageOperation;
			DataFacade.MainContainer.StorageRemoved += OnStorageRemove;
			DataFacade.MainContainer.StorageCreated += OnStorageCreated;
		}

		/// <summary>
		/// Returns the element produced by the copy worker, or null when either proxy is null or
		/// the user declines closing an ethernet connection. mMove is assigned before the null
		/// check, so even a rejected call updates it.
		/// </summary>
		public IElement PasteElement(IElementProxy source, IElementProxy target, bool move, bool pasteAsTemplate = false)
		{
			mMove = move;

			if (source == null || target == null)
				return null;

			IElement result = null;

			// Open serial connections under the source are terminated without asking the user.
			var serialConnectionProxy = GetDependentSerialOpenedConnection(source);
			//if other serial connections are open, they would be closed when paste device on target
			if (serialConnectionProxy != null)
				RestrictedConnectionsManager.Instance.SerialConn.TerminateActive();

			var ethernetConnectionProxy = GetDependentEthernetOpenedConnection(source);
			//if ethernet connections are open, prompt user that changes are not going to take affect
			if (ethernetConnectionProxy != null && !RestrictedConnectionsManager.Instance.EthernetConn.TerminateButAsk(ethernetConnectionProxy))
				return result;

			// The worker gets the move and template flags; its Element is read inside the using
			// block, after Start returns and the dialog is disposed.
			using (AbstractCopyElementWorker worker = FileOperationWorkerFactory.GetCopyElementWorker(DataFacade, FilesManager, source, target, move, pasteAsTemplate))
			{
				var dialog = ProgressDialog.Create(
						mMove ? LanguageResources.GetString("Move") : LanguageResources.GetString("Copy"),
						mMove ? LanguageResources.GetString("DoYouWantToMoveIt") : LanguageResources.GetString("DoYouWantToCopyIt"),
						BackgroundChoiceButtons.YesNo,
						worker,
						true);
				dialog.Start();
				dialog.Dispose();
				result = worker.Element;
			}

			// Copy and cut place file proxies on the shell clipboard, so a file paste clears it
			// again.
			if (source is IFileProxy)
				//Clear Windows Shell clipboard.
				ClipboardWrapper.Clear();

			return result;
		}

		/// <summary>
		/// Proceeds only when the source is a non-template DataDevice and the target is a template
		/// DataDevice; the source then takes the target's IdTemplate.
		/// </summary>
		public void LinkTemplateToDevice(IElementProxy source, IElementProxy target)
		{
			var deviceTemplate = source.Data as DataDevice;
			
			if (deviceTemplate == null)
				return;
			var deviceTarget = target.Data as DataDevice;

			if (deviceTarget == null)
				return;
			if (!deviceTarget.IsTemplate)
				return;

			if (deviceTemplate.IsTemplate)
				return;
			if (!deviceTarget.IsTemplate)
				return;

			// The clone is taken before IdTemplate changes, so Update receives the old state as
			// original and the changed device as the new one.
			var original = ((ICloneable)deviceTemplate).Clone() as IElement;
			deviceTemplate.IdTemplate = deviceTarget.IdTemplate;
			DataFacade.MainContainer.Update(original, deviceTemplate);
		}

		/// <summary>
		/// Only the plain copy marker is left in the context, so a later paste does not treat the
		/// element as a template or as a move.
		/// </summary>
		[CommandHandler("CopyElement")]
		public void OnCopyElement(object sender, CommandEventArgs args)
		{
			var proxy = DataFacade.SelectedElement;
			if (proxy == null)
				return;

			if (proxy.CanCopy)
			{
				mMove = false;
				DataFacade.ContextElements.AddItem(new ToCopyContextElement(proxy));
				DataFacade.ContextElements.Remove<ToCopyContextElementAsTemplate>();
				DataFacade.ContextElements.Remove<ToCutContextElement>();
				PutFilesToSystemClipboard(proxy as IFileProxy);
			}
		}

		/// <summary>
		/// Only devices that are not already templates can be copied as templates.
		/// </summary>
		[CommandHandler("CopyAsTemplate")]
		public void CopyAsTemplate(object sender, EventArgs e)
		{
			var proxy = DataFacade.SelectedElement;
			if (proxy == null)
				return;

			var device = proxy.Data as DataDevice;
			if (device == null)
				return;

			if (device.IsTemplate)
				return;

			if (proxy.CanCopy)
			{
				mMove = false;
				DataFacade.ContextElements.AddItem(new ToCopyContextElementAsTemplate(proxy));
				DataFacade.ContextElements.Remove<ToCopyContextElement>();
				DataFacade.ContextElements.Remove<ToCutContextElement>();
				PutFilesToSystemClipboard(proxy as IFileProxy);
			}
		}

		/// <summary>
		/// Same marker handling as copy, but mMove is true, so a following paste moves the element.
		/// </summary>
		[CommandHandler("CutElement")]
		public void OnCutElement(object sender, CommandEventArgs args)
		{
			var proxy = DataFacade.SelectedElement;
			if (proxy == null)
				return;

			if (proxy.CanCopy)
			{
				mMove = true;
				DataFacade.ContextElements.AddItem(new ToCutContextElement(proxy));
				DataFacade.ContextElements.Remove<ToCopyContextElement>();
				DataFacade.ContextElements.Remove<ToCopyContextElementAsTemplate>();
				PutFilesToSystemClipboard(proxy as IFileProxy);
			}
		}

		/// <summary>
		/// Source lookup order is template copy, then copy, then cut. Only the template marker is
		/// removed here, so a template copy pastes once while copy and cut markers stay for
		/// repeated pastes.
		/// </summary>
		[CommandHandler("PasteElement")]
		public void OnPasteElement(object sender, CommandEventArgs args)
		{
			IElementProxy elementSource = null;
			bool pasteAsTemplate = false;

			elementSource = DataFacade.ContextElements.GetElementAt<ToCopyContextElementAsTemplate>();
			if (elementSource != null)
			{
				pasteAsTemplate = true;
				DataFacade.ContextElements.Remove<ToCopyContextElementAsTemplate>();
			}
			else
			{
				elementSource = DataFacade.ContextElements.GetElementAt<ToCopyContextElement>();
				if (elementSource == null)
					elementSource = DataFacade.ContextElements.GetElementAt<ToCutContextElement>();
			}
			
			var elementTarget = DataFacade.SelectedElement;

			if (elementSource == null || elementSource.Data == null ||
				elementTarget == null || elementTarget.Data == null)
				return;

			// Rejects targets without an element collection, incompatible or non-pasteable
			// targets, inaccessible targets, and moving an element into the parent it already has.
			if (elementTarget.Data.Elements == null ||
				!elementTarget.Data.Elements.IsCompatible(elementSource.Data) ||
				!elementTarget.CanPaste ||
				!Tools.IsElementAccessible(elementTarget.Data) ||
				 (mMove && elementSource.Data.Parent == elementTarget.Data))
				return;

			PasteElement(elementSource, elementTarget, mMove, pasteAsTemplate);
		}

		[CommandHandler("PredecessorVisibleToogle")]
		public void OnPredecessorVisibleToogle(object sender, CommandEventArgs args)
		{
			PredecessorVisible = !PredecessorVisible;
		}

		/// <summary>
		/// Each display option property reads its stored setting, and its setter saves the settings
		/// at once and redraws the view; the toggle handlers just invert the current value.
		/// </summary>
		public bool PredecessorVisible
		{
			get { return Settings.Properties.Settings.Default.ExplorerItemShowPredecessor; }
			set 
			{
				Settings.Properties.Settings.Default.ExplorerItemShowPredecessor = value;
				Settings.Properties.Settings.Default.Save();
				ViewInstance.UpdateView();
			}
		}


		[CommandHandler("AccessLevelVisibleToogle")]
		public void OnACLevelVisibleToogle(object sender, CommandEventArgs args)
		{
			ACLevelVisible = !ACLevelVisible;
		}

		public bool ACLevelVisible
		{
			get { return Settings.Properties.Settings.Default.ExplorerItemShowACLevel; }
			set
			{
				Settings.Properties.Settings.Default.ExplorerItemShowACLevel = value;
				Settings.Properties.Settings.Default.Save();
				ViewInstance.UpdateView();
			}
		}


		[CommandHandler("ExplorerShowLines")]
		public void OnShowLinesToogle(object sender, CommandEventArgs args)
		{
			ExplorerShowLines = !ExplorerShowLines;
		}

		/// <summary>
		/// Unlike the other options, changing this one only updates the tree line status instead of
		/// redrawing the whole view.
		/// </summary>
		public bool ExplorerShowLines
		{
			get { return Settings.Properties.Settings.Default.ExplorerShowTreeViewLines; }
			set
			{
				Settings.Properties.Settings.Default.ExplorerShowTreeViewLines = value;
				Settings.Properties.Settings.Default.Save();
				ViewInstance.UpdateTreeLinesStatus();
			}
		}

		/// <summary>
		/// The DisplayShortFileNames command inverts the ExplorerDisplayLongFileNames setting.
		/// </summary>
		[CommandHandler("DisplayShortFileNames")]
		public void OnDisplayLongFileNames(object sender, CommandEventArgs args)
		{
			DisplayLongFileNames = !DisplayLongFileNames;
		}

		public bool DisplayLongFileNames
		{
			get { return Settings.Properties.Settings.Default.ExplorerDisplayLongFileNames; }
			set
			{
				Settings.Properties.Settings.Default.ExplorerDisplayLongFileNames = value;
				Settings.Properties.Settings.Default.Save();
				ViewInstance.UpdateView();
			}
		}


		[CommandHandler("ExportShortFileNames")]
		public void OnExportShortFileNames(object sender, CommandEventArgs args)
		{
			ExportShortFileNames = !ExportShortFileNames;
		}

		public bool ExportShortFileNames
		{
			get { return Settings.Properties.Settings.Default.ExportShortFileNames; }
			set
			{
				Settings.Properties.Settings.Default.ExportShortFileNames = value;
				Settings.Properties.Settings.Default.Save();
				ViewInstance.UpdateView();
			}
		}

		/// <summary>
		/// Acts only on a selected DataFile whose parent's element collection implements
		/// IHasDefault; the current default and the new file are both handed to the container.
		/// </summary>
		[CommandHandler("NodeSetDefaultFile")]
		public void OnSetDefaultFile(object sender, CommandEventArgs args)
		{
			IElementProxy p = DataFacade.SelectedElement;
			DataFile dfl = p == null ? null : p.Data as DataFile;
			if (dfl != null && dfl.Parent != null)
			{
				IHasDefault ifd = dfl.Parent.Elements as IHasDefault;
				if (ifd != null)
					DataFacade.MainContainer.ChangeDefaultElement(ifd.DefaultElement, dfl);
			}
		}

		/// <summary>
		/// The tree node is removed only when the operation was not canceled, but the view state is
		/// refreshed in both cases.
		/// </summary>
		private void OnStorageRemove(object sender, OperationEventArgs e)
		{
			if (!DataFacade.IsInitialized)
				return;
			if (!e.Canceled)
				ViewInstance.RemoveTLV(e.Content);
			ViewInstance.UpdateViewState();
		}

		private void OnStorageCreated(object sender, OperationEventArgs e)
		{
			if (!DataFacade.IsInitialized)
				return;
			if (!e.Canceled)
				ViewInstance.InsertTLV(e.Content);
			ViewInstance.UpdateViewState();
		}

		/// <summary>
		/// Switches the view into its progress state; OnStorageLoaded and OnStorageOperation later
		/// call UpdateViewState to leave it.
		/// </summary>
		private void OnStorageLUOperation(object sender, OperationEventArgs e)
		{
			if (!DataFacade.IsInitialized)
				return;
			ViewInstance.SetViewState(ViewState.Progress);
		}

		private void OnStorageOperation(object sender, OperationEventArgs e)
		{
			if (!DataFacade.IsInitialized)
				return;

			if (!e.Canceled)
				ViewInstance.UpdateCascadeTLV(e.Content);
			ViewInstance.UpdateViewState();
		}

		/// <summary>
		/// A loaded storage is refreshed with its whole subtree and expanded, then the
		/// PanelExplorerShow command is executed.
		/// </summary>
		private void OnStorageLoaded(object sender, OperationEventArgs e)
		{
			if (!DataFacade.IsInitialized)
				return;

			if (!e.Canceled)
			{
				ViewInstance.UpdateCascadeTLV(e.Content);
				ViewInstance.ExpandTLV(e.Content);
			}
			ViewInstance.UpdateViewState();
			CommandManager.GetCommand("PanelExplorerShow").Execute();
		}

		/// <summary>
		/// Mirrors the facade selection into the tree; a null selection sets the selected node to
		/// null.
		/// </summary>
		private void OnSelectionChanged(object sender, EventArgs<IElementProxy> e)
		{
			TLVElement selectedNode = null;
			if (e.Content != null)
				selectedNode = ((TLVModel)ViewInstance.TLVControl.Model).FindNodeInFlatList(e.Content.Data);
			ViewInstance.SelectedNodeTLV = selectedNode;
		}

		private void OnAfterRefresh(object sender, EventArgs<IElementProxy> e)
		{
			if (e.Content != null)
			{
				ViewInstance.RefreshTLV(e.Content.Data);
			}
		}

		/// <summary>
		/// InsertTLV returns the proxy of the new node, which is validated; after a move, logon
		/// proxies for the device are updated too. The new node is then selected and expanded
		/// unless it is hidden.
		/// </summary>
		private void OnAfterInsert(object sender, OperationEventArgs e)
		{
			if (!DataFacade.IsInitialized)
				return;
			if (!e.Canceled)
			{
				IElementProxy p = ViewInstance.InsertTLV(e.Content);

				if (p != null)
				{
					DataFacade.ValidateElementProxy(p);

					if (mMove)
						DeviceLogOnHandler.Instance.ActualizeProxiesForLogOnCyberSecurityDevices(p);
					
					TLVElement node = ((TLVModel)ViewInstance.TLVControl.Model).FindNodeInFlatList(p.Data);
					Melrovex.TLV.Tree.TreeNodeAdv tlvNode = ViewInstance.TLVControl.FindNodeByTag(node);
					if (!node.IsHidden)
					{
						ViewInstance.SelectedNodeTLV = node;
						tlvNode.Expand();
					}
				}
			}
		}

		private void OnAfterUpdate(object sender, UpdateOperationEventArgs e)
		{
			if (!DataFacade.IsInitialized)
				return;
			if (!e.Canceled)
				ViewInstance.UpdateTLV(e.Element);
		}

		/// <summary>
		/// A canceled delete refreshes the subtree instead, so the tree shows the element's actual
		/// state again.
		/// </summary>
		private void OnAfterDelete(object sender, OperationEventArgs e)
		{
			if (!DataFacade.IsInitialized)
				return;
			if (!e.Canceled)
				ViewInstance.RemoveTLV(e.Content);
			else
				ViewInstance.UpdateCascadeTLV(e.Content);
		}

		/// <summary>
		/// Fills the tree from the container root once the facade is ready.
		/// </summary>
		private void OnDataFacadeInitialized(object sender, EventArgs e)
		{
			ViewInstance.InsertTLV(DataFacade.MainContainer.Container);
			ViewInstance.UpdateViewState();
		}

		
		/// <summary>
		/// The drop list holds the file's path first, followed by the related files that
		/// FilesManager finds on disk.
		/// </summary>
		private void PutFilesToSystemClipboard(IFileProxy fileProxy)
		{
			if (fileProxy == null)
				return;
			
			StringCollection fileDropList = new StringCollection() { fileProxy.Path };

			List<string> list = FilesManager.GetExistRelatedFiles(fileProxy.Path, fileProxy.ProtocolType, true);
			fileDropList.AddRange(list.ToArray());

			ClipboardWrapper.SetFileDropList(fileDropList);
		}

		/// <summary>
		/// Returns the first opened ethernet proxy among all ethernet connections below the
		/// element, or null; Contains is checked before indexing Proxies.
		/// </summary>
		private EthernetConnectionProxy GetDependentEthernetOpenedConnection(IElementProxy movedElement)
		{
			foreach(var connectionElement in movedElement.Data.GetAllChildrenByType<DataEthernetConnection>())
			{
				if (DataFacade.Proxies.Contains(connectionElement))
				{
					var proxy = DataFacade.Proxies[connectionElement] as EthernetConnectionProxy;
					if (proxy.IsConnectionOpened)
						return proxy;
				}
			}

			return null;
		}

		/// <summary>
		/// Serial variant of the search; entries whose proxy is not a SerialConnectionProxy are
		/// skipped by the null check.
		/// </summary>
		private SerialConnectionProxy GetDependentSerialOpenedConnection(IElementProxy movedElement)
		{
			foreach (var connectionElement in movedElement.Data.GetAllChildrenByType<DataSerialConnection>())
			{
				if (DataFacade.Proxies.Contains(connectionElement))
				{
					var proxy = DataFacade.Proxies[connectionElement] as SerialConnectionProxy;
					if (proxy != null && proxy.IsConnectionOpened)
						return proxy;
				}
			}

			return null;
		}
	}
}
