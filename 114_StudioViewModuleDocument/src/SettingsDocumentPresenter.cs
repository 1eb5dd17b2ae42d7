/*
 * Acts as the presenter for one open settings document, linking the view to its model, editor,
 * clipboard, header analyser and file wrapper. The file proxy decides whether the document counts
 * as external, and that choice steers saving and whether the file is deleted on close.
 * OnBeforeLoad must run before most other calls: it prepares the wrapper and registers the view in
 * FilesManager.OpenFiles under the proxy. The lookup methods then find the document form and its
 * tree through that registration. Device transfers, copies and print exports run workers under a
 * progress dialog, then refresh the view and may offer a log file. Subclasses fill in LoadToView
 * and PrepareSettingsFileWrapper for each file type.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Resources;
using System.Text.RegularExpressions;
using System.Windows.Forms;

using Melrovex;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Facade;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Library.File;
using Studio.Infrastructure;
using Studio.View.Library;
using WinFormsUI.Docking;

using Studio.View.Module.Document.Analyzers;
using Studio.View.Module.Document.Editors;
using Studio.View.Module.Document.SettingsDocumentClipboards;

using Studio.View.Module.Document.SettingsDocumentTasks;
using Studio.View.Controls.Dialog;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Module.Document;
using Melrovex.Globalization;
using Studio.Logger;
using Studio.MsgBox;
using Studio.Settings.Properties;
using Melrovex.TLV.Tree;

namespace Studio.View.Module.Document
{
  /// <summary>
  /// Base presenter for settings documents. Subclasses supply file-type specific loading through
  /// the virtual hooks, while the shared save, transfer and edit logic lives here.
  /// </summary>
  public class SettingsDocumentPresenter : GenericPresenter<ISettingsDocumentView>
  {
    #region member declaration

    /// <summary>
    /// Item model behind the view. Its modify flags make up half of IsModified, and
    /// RefreshVisibilityChangedCells keeps its invisible-item list current.
    /// </summary>
    SettingsDocumentModel mSettingsDocumentModel;
    /// <summary>
    /// Compares the comment header against the wrapper. A header difference counts as a
    /// modification even when the model is clean.
    /// </summary>
    SettingsDocumentHeaderAnalyser mHeaderAnalyser;
    SettingsDocumentEditor mSettingsDocumentEditor;
    /// <summary>
    /// Optional PSL document. Save writes it before the settings file whenever it is set.
    /// </summary>
    protected PSLDocument mPSLDocument;

    /// <summary>
    /// Wrapper around the loaded settings file, supplied by subclasses through the protected
    /// setter. Dispose releases it, and several methods return false or skip work while it is null.
    /// </summary>
    AFileSetting mFileWrapper;
    IFileProxy mFileProxy = null;
    bool mDisposed = false;
    /// <summary>
    /// Set by OnSetFileProxy for proxies outside the data container. It selects the external save
    /// paths and, together with the next flag, the deletion done by OnClose.
    /// </summary>
    bool mIsExternalFile = false;
    /// <summary>
    /// False while an external file is still temporary. OnClose deletes an unsaved external file,
    /// and SaveAs deletes its old copy the first time it is saved.
    /// </summary>
    bool mIsExternalFileSaved = false;
    /// <summary>
    /// Template flag. The setter forwards every assignment to the view.
    /// </summary>
    bool mIsTemplate = false;

    SettingsDocumentClipboard mSettingsDocumentClipboard;

    #endregion

    public PSLDocument GetPSLDocument()
    {
      return mPSLDocument;
    }

    public void SetPSLDocument(PSLDocument doc)
    {
      mPSLDocument = doc;
    }

    #region construction

    /// <summary>
    /// Stores the injected collaborators and creates a fresh header analyser. The file proxy and
    /// wrapper are assigned later, so the object is not usable for file work until then.
    /// </summary>
    protected internal SettingsDocumentPresenter(ISettingsDocumentView view, SettingsDocumentModel settingsDocumentModel, SettingsDocumentClipboard clipboard, SettingsDocumentEditor settingsDocumentEditor)
      : base(view)
    {
      mSettingsDocumentModel = settingsDocumentModel;
      mSettingsDocumentClipboard = clipboard;
      mSettingsDocumentEditor = settingsDocumentEditor;

      mHeaderAnalyser = new SettingsDocumentHeaderAnalyser();
    }

    /// <summary>
    /// Releases the file wrapper only on an explicit dispose, and always calls the base class
    /// through finally. The flag set at the end makes later calls do nothing.
    /// </summary>
    protected override void Dispose(bool dispose)
    {
      if (!mDisposed)
      {
        try
        {
          if (dispose)
          {
            if (mFileWrapper != null)
            {
              mFileWrapper.Dispose();
              mFileWrapper = null;
            }
          };
        }
        finally
        {
          base.Dispose(dispose);
        }
      }

      mDisposed = true;
    }

    #endregion

    #region public methods

    public SettingsDocumentModel SettingsDocumentModel
    {
      get { return mSettingsDocumentModel; }
    }

    public List<SettingsDocumentItem> AllSettingsFromModel
    {
      // Exposes the model's flat item list directly, so callers get the same list instance the
      // model holds.
      get { return SettingsDocumentModel.FlatItemList; }
    }

    public SettingsDocumentClipboard Clipboard
    {
      get { return mSettingsDocumentClipboard; }
    }
    /// <summary>
    /// Copies setting data from source to target through a copy worker shown in a progress dialog
    /// over the active form. The whole view is then rebuilt so the copied values appear. The fourth
    /// argument passes the inverse of the user's confirmation setting.
    /// </summary>
    public void CopySettingsData(List<ISettingElement> source, List<ISettingElement> target)
    {
      SettingsDocumentCopyWorker copyWorker = new SettingsDocumentCopyWorker(source, target, mSettingsDocumentClipboard);

      ProgressDialog progressDialog = ProgressDialog.Create(
        LanguageResources.GetString("CopyingData") + "...",
        LanguageResources.GetString("PleaseWait") + "...",
        copyWorker,
        !Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp,
        false);

      // Resets the progress bar before starting, so a reused dialog does not show a stale value.
      progressDialog.Value = 0;
      progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
      RefreshViewInstance();
    }
    #endregion

    #region Properties

    /// <summary>
    /// Gets SettingsDocumentItem being wrapper for ISetting of Data Proxy
    /// </summary>
    public AFileSetting FileWrapper
    {
      get { return mFileWrapper; }
      protected set { mFileWrapper = value; }
    }

    internal bool IsExternalFile { get { return mIsExternalFile; } }

    public bool IsTemplate
    {
      get { return mIsTemplate; }
      protected set
      {
        mIsTemplate = value;
        ViewInstance.ShowTemplate(mIsTemplate);
      }
    }

    public IFileProxy FileProxy
    {
      get { return mFileProxy; }
      // Stores the proxy first, then classifies it. OnSetFileProxy only ever sets the external
      // flags and never clears them.
      set
      {
        mFileProxy = value;
        OnSetFileProxy(value);
      }
    }

    public bool IsModified
    {
      get
      {
        // True if either the header analyser reports a changed header or any model item carries a
        // modify flag.
        return mHeaderAnalyser.CheckHeader(mFileWrapper) || mSettingsDocumentModel.IsModified;
      }

      // Setting true only marks the view. Setting false also clears every model modify flag, so a
      // later read returns false unless the header still differs.
      private set
      {
        bool isModified = value;

        // update view
        ViewInstance.MarkAsModified(isModified);

        // update model
        if (isModified == false)
        {
          mSettingsDocumentModel.RemoveAllModifyFlags();
        }
      }
    }

    internal bool AllowSaveInPrintFileSingleSetting
    {
      get
      {
        // Returns false while no wrapper is loaded; otherwise the wrapper decides.
        return FileWrapper != null && FileWrapper.AllowSaveInPrintFileSingleSetting;
      }
    }
    #endregion

    #region protected_methods

    /// <summary>
    /// Marks the document external when the proxy is an external proxy or has no typed data or
    /// parent in the container. For example, a proxy whose TypedData.Parent is null is external
    /// even if it is not an IExternalFileProxy. A null proxy leaves both flags unchanged.
    /// </summary>
    void OnSetFileProxy(IFileProxy proxy)
    {
      if (proxy == null)
      {
        return;
      }

      if (proxy is IExternalFileProxy || proxy.TypedData == null || proxy.TypedData.Parent == null)
      {
        mIsExternalFile = true;

        IExternalFileProxy externalFileProxy = proxy as IExternalFileProxy;
        // Only a non-temporary external proxy counts as already saved. Temporary ones, and
        // parentless non-external proxies, stay unsaved, so OnClose deletes their files.
        if (externalFileProxy != null
          && externalFileProxy.IsTemporary == false)
        {
          mIsExternalFileSaved = true;
        }
      }
    }

    /// <summary>
    /// Finds the item at an address under a node, depth first, and returns the first hit. A node
    /// tagged with an item is checked on its own and its children are not searched; only untagged
    /// nodes are descended into. For address "002.010", a tagged node with that address returns
    /// itself and sets foundNode, while any other tagged node returns null.
    /// </summary>
    internal SettingsDocumentItem GetItem(Melrovex.TLV.Tree.TreeNodeAdv node, string address, out Melrovex.TLV.Tree.TreeNodeAdv foundNode)
    {
      SettingsDocumentItem item = node.Tag as SettingsDocumentItem;

      if (item != null)
      {
        if (item.Address == address)
        {
          foundNode = node;
          return item;
        }
        else
        {
          foundNode = null;
          return null;
        }
      }
      else
      {
        // it is assumed that only the current node

        SettingsDocumentItem i = null;
        foundNode = null;
        foreach (Melrovex.TLV.Tree.TreeNodeAdv childNode in node.Children)
        {
          i = GetItem(childNode, address, out foundNode);
          if (i != null)
          {
            break;
          }
        }

        if (i != null)
        {
          return i;
        }
      }
      // Reached when no child of an untagged node matched, so both results are null.
      foundNode = null;
      return null;
    }

    /// <summary>
    /// Copies each template-marked setting of the source document into the setting with the same
    /// address in this document. Both documents must be open in FilesManager. The method returns
    /// false only when a form or tree is missing, and true otherwise even if nothing was copied.
    /// </summary>
    internal bool MergeFile(IFileProxy srcFileProxy)
    {
      SettingsDocument sourceSetForm = FilesManager.OpenFiles[srcFileProxy] as SettingsDocument;
      if (sourceSetForm == null)
        return false;

      Melrovex.TLV.Tree.TreeListView source = sourceSetForm.TreeListViewAdv;
      if (source == null)
        return false;

      SettingsDocument destSetForm = FilesManager.OpenFiles[mFileProxy] as SettingsDocument;
      if (destSetForm == null)
        return false;

      Melrovex.TLV.Tree.TreeListView dest = destSetForm.TreeListViewAdv;
      if (dest == null)
        return false;

      bool bRefreshNeeded = false;
      foreach (Melrovex.TLV.Tree.TreeNodeAdv node in source.AllNodes)
      {
        // Is source node a template
        SettingsDocumentItem srcItem = node.Tag as SettingsDocumentItem;
        if (srcItem != null && srcItem.IsTemplate)
        {
          // Copy value
          ISetting srcSetting = srcItem.Tag as ISetting;

          if (srcSetting != null)
          {
            // find node in destination
            foreach (Melrovex.TLV.Tree.TreeNodeAdv destNode in dest.AllNodes)
            {
              Melrovex.TLV.Tree.TreeNodeAdv destistNode = null;
              SettingsDocumentItem destItem = GetItem(destNode, srcItem.Address, out destistNode);
              if (destItem != null)
              {
                ISetting destSetting = destItem.Tag as ISetting;
                // When the clipboard refuses the copy, this source item is skipped without
                // updating values or requesting a refresh.
                if (!mSettingsDocumentClipboard.CopySetting(destSetting, srcSetting))
                {
                  break;
                }

                destItem.UpdateValues();
                // Propagates the change indication to the ancestors of the changed setting, so its
                // groups show it as changed.
                mSettingsDocumentEditor.IndicateValueChangesForAncestors(destSetting);
                bRefreshNeeded = true;

                break;
              }
            }
          }
        }
      }

      // Rebuilds the destination view and broadcasts the selection only if at least one setting
      // was copied.
      if (bRefreshNeeded)
      {
        destSetForm.UpdateView();
        DataFacade.BroadcastSelection();
      }
      return true;
    }

    /// <summary>
    /// Counts template-marked items over all tree nodes. Returns -1 when the document form or its
    /// tree is not available, which callers can tell apart from a real count of zero.
    /// </summary>
    internal int GetTemplateItemNum()
    {
      SettingsDocument settingsDocumentForm = FilesManager.OpenFiles[mFileProxy] as SettingsDocument;
      if (settingsDocumentForm == null)
        return -1;

      Melrovex.TLV.Tree.TreeListView treelistviewadv = settingsDocumentForm.TreeListViewAdv;
      if (treelistviewadv == null)
        return -1;

      int nTemplate = 0;
      foreach (Melrovex.TLV.Tree.TreeNodeAdv node in treelistviewadv.AllNodes)
      {
        SettingsDocumentItem item = node.Tag as SettingsDocumentItem;
        if (item != null && item.IsTemplate)
        {
          nTemplate++;
        }
      }

      return nTemplate;
    }

    /// <summary>
    /// Lets the subclass build the file wrapper before the form is registered under the proxy. The
    /// lookups done through FilesManager.OpenFiles[mFileProxy] depend on this registration.
    /// </summary>
    internal void OnBeforeLoad(string dataModel, string language)
    {
      PrepareSettingsFileWrapper(FileProxy, dataModel, language);

      if (mFileProxy != null && ViewInstance != null)
      {
        FilesManager.OpenFiles.Add(mFileProxy, ViewInstance as Form);
      }
      DataFacade.BroadcastSelection();
    }

    /// <summary>
    /// Deletes an unsaved external file together with its .dscp file of the same name. The saved
    /// flag is set first so a repeated close does not try again. Unlike SaveAs, these deletions are
    /// not wrapped in a try block.
    /// </summary>
    internal void OnClose()
    {
      if (!mIsExternalFileSaved && mIsExternalFile)
      {
        string fileName = mFileProxy.Path;

        mIsExternalFileSaved = true;

        System.IO.File.Delete(fileName);
        System.IO.File.Delete(Path.ChangeExtension(fileName, ".dscp"));
      }

      if (FilesManager != null && mFileProxy != null)
      {
        // Removes the registration added in OnBeforeLoad, then broadcasts so other parts see the
        // changed set of open files.
        FilesManager.OpenFiles.Remove(mFileProxy);

        DataFacade.BroadcastSelection();
      }
    }

    /// <summary>
    /// Refuses sending if any non-group element is disabled; group elements are not checked
    /// themselves. Otherwise the wrapper decides, and a missing wrapper means false. An empty array
    /// goes straight to the wrapper check.
    /// </summary>
    internal bool AllowSettingsSend(ASettingElement[] elements)
    {
      foreach (ASettingElement element in elements)
      {
        if (!element.IsGroup)
        {
          if (!element.Enabled)
          {
            return false;
          }
        }
      }

      return FileWrapper != null && FileWrapper.AllowSettingsSend(elements);
    }

    internal bool AllowSettingsExtract(ASettingElement[] elements)
    {
      return FileWrapper != null && FileWrapper.AllowSettingsExtract(elements);
    }

    internal void SetUILanguage(string cultureName)
    {
      if (FileWrapper != null)
      {
        FileWrapper.SetUILanguage(cultureName);
      }
    }

    /// <summary>
    /// Puts the view into its loading state, then hands the subclass a callback that clears the
    /// modified state once loading is done.
    /// </summary>
    internal void LoadData()
    {
      ViewInstance.SetViewState(false, LanguageResources.GetString("Loading"), false);

      MarkAsNonModified markAsNonModified = delegate { IsModified = false; };

      LoadToView(markAsNonModified);
    }

    /// <summary>
    /// For each specific settings file (TAB, Xidmsconfig, HD5...) we must implement this method
    /// </summary>
    /// <param name="markAsNonModified"></param>
    protected virtual void LoadToView(MarkAsNonModified markAsNonModified)
    {
    }

    /// <summary>
    /// True if any element, searched recursively through groups, is a setting of type
    /// eDT_TAP_NUMBER. Each element is tried both as a group and as a setting, and the overload
    /// whose cast yields null returns false.
    /// </summary>
    bool IsUpdateViewNeeded(ASettingElement[] settingElement)
    {
      if (settingElement == null)
        return false;

      foreach (ASettingElement element in settingElement)
      {
        if (IsUpdateViewNeeded(element as ASettingsGroup))
        {
          return true;
        }

        if (IsUpdateViewNeeded(element as ISetting))
        {
          return true;
        }
      }

      return false;
    }

    /// <summary>
    /// Walks the children by index and recurses into subgroups, so settings at any depth are found.
    /// </summary>
    bool IsUpdateViewNeeded(ASettingsGroup settingsGroup)
    {
      if (settingsGroup == null)
        return false;

      for (int i = 0; i < settingsGroup.Count; i++)
      {
        ISettingElement element = settingsGroup.GetChild(i);

        if (element.IsGroup)
        {
          if (IsUpdateViewNeeded((ASettingsGroup)element))
          {
            return true;
          }
        }
        else
        {
          if (IsUpdateViewNeeded(element as ISetting))
          {
            return true;
          }
        }
      }

      return false;
    }

    /// <summary>
    /// Only the eDT_TAP_NUMBER data type makes a send require a full view rebuild.
    /// </summary>
    bool IsUpdateViewNeeded(ISetting setting)
    {
      if (setting == null)
        return false;

      bool res = false;
      if (setting.Type == ISetting.tagDataType.eDT_TAP_NUMBER)
      {
        res = true;
      }

      return res;
    }

    /// <summary>
    /// Sends the given elements to the device and does nothing for a null or empty array. The start
    /// time is taken before sending so the log check afterwards can tell whether the log was
    /// written during this transfer.
    /// </summary>
    internal void UploadData(ASettingElement[] elements)
    {
      if (elements == null || elements.Length < 1)
      {
        return;
      }

      DateTime date = DateTime.Now;

      // Creates the worker in sender mode, with the data facade, wrapper, elements and proxy it
      // needs for the transfer.
      SettingsDocumentDeviceWorker deviceWorker = new SettingsDocumentDeviceWorker(DataFacade, SettingsDocumentDeviceWorker.WorkerServiceType.wstAsSender, mFileWrapper, elements, mFileProxy);

      ProgressDialog progressDialog = ProgressDialog.Create(
        LanguageResources.GetString("Sending") + "...",
        LanguageResources.GetString("PleaseWait") + "...",
        deviceWorker,
        !Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp);

      progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
      // dispose of the progress dialog as insert register will not work for further downloading
      progressDialog.Dispose();
      deviceWorker.Dispose();

      // After a send, the view is rebuilt only when the send succeeded and it involved a
      // TAP-number setting.
      if (deviceWorker.Succeeded && IsUpdateViewNeeded(elements))
      {
        // A task may have modified the model, so, we have to update the view.
        RefreshViewInstance();
      }

      DoesUserWantsToSeeLogFile(date);
    }

    /// <summary>
    /// Extracts the given elements from the device. Any successful extract rebuilds the view,
    /// because the extracted values replace model data. A null or empty array does nothing.
    /// </summary>
    internal void DownloadData(ASettingElement[] elements)
    {
      if (elements == null || elements.Length < 1)
      {
        return;
      }

      DateTime date = DateTime.Now;

      SettingsDocumentDeviceWorker deviceWorker = new SettingsDocumentDeviceWorker(DataFacade, SettingsDocumentDeviceWorker.WorkerServiceType.wstAsExtractor, mFileWrapper, elements, mFileProxy);

      ProgressDialog progressDialog = ProgressDialog.Create(
        LanguageResources.GetString("ExtractingFromDevice") + "...",
        LanguageResources.GetString("PleaseWait") + "...",
        deviceWorker,
        !Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp);

      progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());

      // rebuild UI if download task is completed without error
      if (deviceWorker.Succeeded)
      {
        // A task may have modified the model, so, we have to update the view.
        RefreshViewInstance();
      }

      // dispose of the progress dialog as insert register will not work for further downloading
      progressDialog.Dispose();
      deviceWorker.Dispose();

      DoesUserWantsToSeeLogFile(date);
    }

    /// <summary>
    /// Exports the elements as a text print file chosen through a save dialog. The default name is
    /// the wrapper's path and file name with a txt extension, for example directory "D:\cfg" with
    /// "relay.tab" gives "D:\cfg\relay.txt". Cancelling the dialog returns before any work starts.
    /// </summary>
    internal void SaveInPrintFormat(ASettingElement[] elements, string userNotes)
    {
      if (elements == null || elements.Length < 1)
      {
        return;
      }

      string filename = Path.ChangeExtension(Path.Combine(mFileWrapper.FilePath, mFileWrapper.FileName), "txt");

      using (SaveFileDialog sfd = new SaveFileDialog())
      {
        sfd.Filter = string.Format("{0} (*.txt)|*.txt", LanguageResources.GetString("PrintFile"));
        sfd.FilterIndex = 0;
        sfd.RestoreDirectory = true;
        sfd.CheckPathExists = true;
        sfd.OverwritePrompt = true;
        sfd.FileName = filename;
        sfd.AddExtension = true;
        sfd.DefaultExt = "txt";
        if (sfd.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) != DialogResult.OK)
        {
          return;
        }
        filename = sfd.FileName;
        // The suffix check is case-sensitive, so a name such as "A.TXT" becomes "A.TXT.txt".
        if (sfd.FileName.EndsWith(".txt") == false)
        {
          filename += (".txt");
        }
      }

      DateTime date = DateTime.Now;

      SettingsDocumentSaveInPrintFileWorker saveInPrintFileWorker =
        new SettingsDocumentSaveInPrintFileWorker(FilesManager, mFileWrapper, elements, filename, userNotes);

      ProgressDialog progressDialog = ProgressDialog.Create(
        LanguageResources.GetString("Saving") + "...",
        LanguageResources.GetString("PleaseWait") + "...",
        saveInPrintFileWorker,
        true
        );
      // The export runs in a progress dialog over the active form. The log check that follows uses
      // the time taken before the worker was created.
      progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());

      DoesUserWantsToSeeLogFile(date);
    }

    /// <summary>
    /// Offers to open the wrapper's log file only if it exists and was last written strictly after
    /// startTime. A log with exactly the same timestamp is not offered. On Yes, the file opens in
    /// the dock panel taken from the extension sites.
    /// </summary>
    private void DoesUserWantsToSeeLogFile(DateTime startTime)
    {
      string logFile = string.Empty;

      if (mFileWrapper != null)
      {
        logFile = mFileWrapper.GetLogFile();
      }

      if (string.IsNullOrEmpty(logFile) == false && File.Exists(logFile))
      {
        DateTime lastsavetime = File.GetLastWriteTime(logFile);

        if (lastsavetime.CompareTo(startTime) > 0)
        {
          DialogResult res = StudioMessageBox.Show(
            string.Format(LanguageResources.GetString("DuringTransmissionAFileNamedWithNotes"), Path.GetFileName(logFile)),
            LanguageResources.GetString("Question"),
            MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1);

          if (res == DialogResult.Yes)
          {
            FilesManager.OpenTextFile(logFile, ExtenstionSites[KnownExtensionSites.DockPanel] as DockPanel);
          }
        }
      }
    }

    /// <summary>
    /// External proxies are not part of the data facade, so only internal files become the selected
    /// element.
    /// </summary>
    internal void SelectRelatedElement()
    {
      IFileProxy proxy = FileProxy;

      if (proxy == null || proxy is IExternalFileProxy)
      {
        return;
      }

      DataFacade.SelectedElement = proxy;
    }

    internal void CopySettingsToClipboard(object data)
    {
      mSettingsDocumentClipboard.InternalClipboard.SetData(InternalClipboardDataFormat.Settings, data);
    }

    /// <summary>
    /// Copies the selected tree nodes through the clipboard's global text format, unlike the method
    /// above, which stores raw data on the internal clipboard.
    /// </summary>
    internal void CopySettingsToClipboardAsText(ReadOnlyCollection<Melrovex.TLV.Tree.TreeNodeAdv> selectedNodes)
    {
      mSettingsDocumentClipboard.CopySettingsAsGlobal(selectedNodes);
    }

    /// <summary>
    /// Saves the PSL document first, if there is one, then the settings file. Returns true only
    /// when nothing reads as modified afterwards, meaning the header matches and no model flags
    /// remain.
    /// </summary>
    public bool Save()
    {
      SettingsDocumentSave save = new SettingsDocumentSave();
      MarkAsNonModified markAsNonModified = delegate { IsModified = false; };

      if (mPSLDocument != null)
      {
        mPSLDocument.SavePSL();
      }

      save.Save(ViewInstance, mFileProxy, mHeaderAnalyser, mFileWrapper, markAsNonModified);

      return IsModified == false;
    }

    /// <summary>
    /// Saves to a new location. External files use the external dialog and may delete their
    /// temporary original. Internal files create a new data file, which is inserted next to the
    /// current one and becomes the document's proxy. The title is refreshed only after a successful
    /// save.
    /// </summary>
    internal bool SaveAs()
    {
      bool saved = false;

      MarkAsNonModified markAsNonModified = delegate { IsModified = false; };

      if (mIsExternalFile)
      {
        SettingsDocumentSaveAsExternal saveAsExternal = new SettingsDocumentSaveAsExternal();

        string oldFileName = mFileProxy.Path;

        // On the first successful save of a temporary external file, the old file and its .dscp
        // file are deleted.
        if (saveAsExternal.SaveAs(ViewInstance, mFileProxy, mHeaderAnalyser, mFileWrapper, markAsNonModified))
        {
          if (mIsExternalFileSaved == false)
          {
            mIsExternalFileSaved = true;
            try
            {
              System.IO.File.Delete(oldFileName);
              System.IO.File.Delete(Path.ChangeExtension(oldFileName, ".dscp"));
            }
            // cannot delete file if it is still open by the FH
            catch
            {
              // do nothing
            }
          }
          saved = true;
        }
      }
      else
      {
        SettingsDocumentSaveAsInternal saveAsInternal = new SettingsDocumentSaveAsInternal();

        DataFile newDataFile = null;
        // On success, newDataFile holds the created file, which is inserted under the same parent
        // as the current file.
        if (saveAsInternal.SaveAs(ViewInstance, mFileProxy, mHeaderAnalyser, mFileWrapper, markAsNonModified, ref newDataFile, DataFacade))
        {
          // Insert new file
          DataFacade.MainContainer.Insert(newDataFile, FileProxy.Data.Parent);

          // Now, trigger event CurrentProxiesChanged since we added new file.
          if (DataFacade.Proxies.Contains(mFileProxy))
          {
            // The old registration is removed before the view's proxy is switched, and the
            // document is registered again afterwards. The open-files map therefore keys the form
            // by the proxy in use after the switch.
            FilesManager.OpenFiles.Remove(mFileProxy);
            ViewInstance.FileProxy = DataFacade.Proxies[newDataFile] as IFileProxy;
            // Updates the stored header to match the wrapper now that it is saved under the new
            // file.
            mHeaderAnalyser.UpdateSettingsHeader(mFileWrapper);

            FilesManager.OpenFiles.Add(mFileProxy, ViewInstance as Form);

            SelectRelatedElement();
          }

          saved = true;
        }
      }

      if (saved)
      {
        // save file title.
        ViewInstance.RefreshDocumentTitle();
      }

      return saved;
    }

    /// <summary>
    /// Asks the user whether to save pending changes. External files only need the proxy; internal
    /// files need the full save context and the callback that clears the modified state.
    /// </summary>
    internal bool TrySave()
    {
      if (mIsExternalFile)
      {
        SettingsDocumentAskToSaveExternal saveExternal = new SettingsDocumentAskToSaveExternal();
        return saveExternal.TrySave(mFileProxy);
      }
      else
      {
        SettingsDocumentAskToSaveInternal saveInternal = new SettingsDocumentAskToSaveInternal();
        MarkAsNonModified markAsNonModified = delegate { IsModified = false; };
        return saveInternal.TrySave(ViewInstance, mFileProxy, mHeaderAnalyser, mFileWrapper, markAsNonModified);
      }
    }

    /// <summary>
    /// Full rebuild of the view, used when settings may have been added, removed or recomputed.
    /// </summary>
    protected void RefreshViewInstance()
    {
      ViewInstance.UpdateView();
    }

    /// <summary>
    /// Lighter update, used when only a single setting's value changed.
    /// </summary>
    protected void RefreshViewInstanceLight()
    {
      ViewInstance.UpdateViewLight();
    }

    public void RefreshSimple(bool refreshModificationFlag)
    {
      ViewInstance.UpdateView();
      if (refreshModificationFlag)
        IsModified = IsModified;
    }

    /// <summary>
    /// Stores the current comment text in the analyser. If the header now differs from the wrapper,
    /// the document is marked modified; a matching header leaves the current state alone.
    /// </summary>
    internal void AnalyseHeader(string currentCommentText)
    {
      mHeaderAnalyser.SetCommentBuffer(currentCommentText);
      if (mHeaderAnalyser.CheckHeader(mFileWrapper))
      {
        IsModified = true;
      }
    }

    #endregion

    #region Override Methods

    public virtual void CopySubSet()
    {
    }

    /// <summary>
    /// Hook run by OnBeforeLoad to build the file wrapper for the given data model and language,
    /// before the form is registered.
    /// </summary>
    protected virtual void PrepareSettingsFileWrapper(IFileProxy fileProxy, string dataModel, string language)
    {
    }

    /// <summary>
    /// Reloads only when the view's CheckModification returns true.
    /// </summary>
    public void ReloadData()
    {
      if (ViewInstance.CheckModification())
      {
        // reload the view.
        LoadData();
      }
    }

    #endregion

    public virtual void DesignVersion() { }

    /// <summary>
    /// Edits the item with empty values allowed. The refresh level the editor chose is returned
    /// through the ref parameter and applied here, and any other level needs no refresh.
    /// </summary>
    public virtual void EditSettingItem(SettingsDocumentItem settingItem, ref SettingsDocumentEditor.RefreshViewType whichRefreshRequired)
    {
      whichRefreshRequired = mSettingsDocumentEditor.EditSelectedItem(settingItem, true);
      switch (whichRefreshRequired)
      {
        case SettingsDocumentEditor.RefreshViewType.visiblilityChangedRefresh:
          RefreshVisibilityChangedCells(settingItem);
          break;
        case SettingsDocumentEditor.RefreshViewType.allSettingsRefresh:
          RefreshViewInstance(); break;
        case SettingsDocumentEditor.RefreshViewType.singleSettingRefresh:
          RefreshViewInstanceLight(); break;
        default: break;
      }
    }
    
    /// <summary>
    /// Looks for LOGIC items named like "Fct.assignm. outp. 7", where the dots in the pattern match
    /// any character. Group 1, here "7", becomes the pattern "Output\s?07", and the first LOGIC
    /// item matching that pattern is paired with it. Both items' addresses must have at least two
    /// numeric parts separated by dots, such as "012.003" giving 12 and 3. The method returns false
    /// only when the form or tree is missing.
    /// </summary>
    private bool CreateOutputTimerMap()
    {
      SettingsDocument settingsDocumentForm = FilesManager.OpenFiles[mFileProxy] as SettingsDocument;
      if (settingsDocumentForm == null)
        return false;

      Melrovex.TLV.Tree.TreeListView treelistviewadv = settingsDocumentForm.TreeListViewAdv;
      if (treelistviewadv == null)
        return false;

      foreach (Melrovex.TLV.Tree.TreeNodeAdv node in treelistviewadv.AllNodes)
      {
        SettingsDocumentItem outputLogicItem = node.Tag as SettingsDocumentItem;
        if (outputLogicItem != null && outputLogicItem.Parent.Name == "LOGIC")
        {
          Match matchLogicFuncName = Regex.Match(outputLogicItem.Name, "Fct.assignm.\\s?outp.\\s?(\\d+)");
          if (matchLogicFuncName.Success)
          {
            int logicIdx = Int32.Parse(matchLogicFuncName.Groups[1].Value);
            string outputLogicNameMatchingFormat = string.Format("Output\\s?{0:00}", logicIdx);
            foreach (Melrovex.TLV.Tree.TreeNodeAdv nodeWithTimer in treelistviewadv.AllNodes)
            {
              SettingsDocumentItem timerItem = nodeWithTimer.Tag as SettingsDocumentItem;
              if (timerItem != null && timerItem.Parent.Name == "LOGIC")
              {
                Match matchLogicOutputName = Regex.Match(timerItem.Name, outputLogicNameMatchingFormat);
                if (matchLogicOutputName.Success)
                {
                  // check for matching address.
                  string[] outputLogicAddress = outputLogicItem.Address.Split('.');
                  string[] timerLogicAddress = timerItem.Address.Split('.');
                  int outputLogicFirstIdx = Int32.Parse(outputLogicAddress[0]);
                  int outputLogicSecIdx = Int32.Parse(outputLogicAddress[1]);
                  int timerLogicFirstIdx = Int32.Parse(timerLogicAddress[0]);
                  int timerLogicSecIdx = Int32.Parse(timerLogicAddress[1]);
                  break;
                }
              }
            }
          }
        }
      }
      return true;
    }

    /// <summary>
    /// Builds the address from column and row as three-digit parts, so column 5 and row 12 give
    /// "005.012". The method edits the first item found there and applies the refresh level the
    /// editor chose. It returns false when the form, tree or item is missing, or when the editor
    /// reports noSettingsRefresh.
    /// </summary>
    public bool EditSettingItem(int column, int row, out SettingsDocumentItem settingItem, bool allowEmptyValue = true)
    {
      settingItem = null;

      SettingsDocument settingsDocumentForm = FilesManager.OpenFiles[mFileProxy] as SettingsDocument;
      if (settingsDocumentForm == null)
        return false;

      Melrovex.TLV.Tree.TreeListView treelistviewadv = settingsDocumentForm.TreeListViewAdv;
      if (treelistviewadv == null)
        return false;

      string address = string.Format("{0:D3}.{1:D3}", column, row);

      foreach (Melrovex.TLV.Tree.TreeNodeAdv node in treelistviewadv.AllNodes)
      {
        Melrovex.TLV.Tree.TreeNodeAdv foundNode;
        settingItem = GetItem(node, address, out foundNode);
        if (settingItem != null)
        {
          break;
        }
      }


      if (settingItem == null)
        return false;


      ISetting setting = settingItem.Tag as ISetting;

      SettingsDocumentEditor.RefreshViewType refreshViewLevel = mSettingsDocumentEditor.EditSelectedItem(settingItem, allowEmptyValue);

      // Levels not listed here, including noSettingsRefresh, change nothing in the view.
      switch (refreshViewLevel)
      {
        case SettingsDocumentEditor.RefreshViewType.visiblilityChangedRefresh:
          RefreshVisibilityChangedCells(settingItem);
          break;
        case SettingsDocumentEditor.RefreshViewType.allSettingsRefresh:
          RefreshViewInstance();
          break;
        case SettingsDocumentEditor.RefreshViewType.singleSettingRefresh:
          RefreshViewInstanceLight();
          break;

      }

      return (refreshViewLevel != SettingsDocumentEditor.RefreshViewType.noSettingsRefresh);
    }

    /// <summary>
    /// Defers to the open document form, and returns false when this document is not registered as
    /// open.
    /// </summary>
    public bool BelongsToLogicGroup(int column, int row)
    {
      SettingsDocument settingsDocumentForm = FilesManager.OpenFiles[mFileProxy] as SettingsDocument;
      if (settingsDocumentForm == null)
        return false;
      return settingsDocumentForm.BelongsToLogicGroup(column, row);
    }

    /// <summary>
    /// Uses the same "column.row" three-digit address lookup as EditSettingItem, but only returns
    /// the item without editing it.
    /// </summary>
    public bool GetSettingItem(int column, int row, out SettingsDocumentItem settingItem)
    {
      settingItem = null;

      SettingsDocument settingsDocumentForm = FilesManager.OpenFiles[mFileProxy] as SettingsDocument;
      if (settingsDocumentForm == null)
        return false;

      Melrovex.TLV.Tree.TreeListView treelistviewadv = settingsDocumentForm.TreeListViewAdv;
      if (treelistviewadv == null)
        return false;

      string address = string.Format("{0:D3}.{1:D3}", column, row);

      foreach (Melrovex.TLV.Tree.TreeNodeAdv node in treelistviewadv.AllNodes)
      {
        Melrovex.TLV.Tree.TreeNodeAdv foundNode;
        settingItem = GetItem(node, address, out foundNode);
        if (settingItem != null)
        {
          break;
        }
      }

      return (settingItem != null);
    }

    /// <summary>
    /// Finds the items whose visibility changed since the last recorded invisible list and forces
    /// an update of each one's parent group, or of the item itself when it has no parent. For
    /// example, with {A,B} invisible before and {B,C} now, the changed set is {A,C}. The edited
    /// item's group is always included. The new list is then stored and the modified state
    /// resynchronised.
    /// </summary>
    private void RefreshVisibilityChangedCells(SettingsDocumentItem settingItem)
    {
      var newInvisibleSettings =
          mSettingsDocumentModel.FlatItemList.Where
          (x =>
            !x.Data.Visible
          )
          .ToList();

      var affectedGroups =
        mSettingsDocumentModel.InvisibleItemList.Except(newInvisibleSettings).Concat(newInvisibleSettings.Except(mSettingsDocumentModel.InvisibleItemList))
        .Select(x => x.Parent ?? x)
        .Distinct()
        .ToList();

      var parent = settingItem.Parent ?? settingItem;
      if (!affectedGroups.Contains(parent))
      {
        affectedGroups.Add(parent);
      }

      affectedGroups.ForEach(
        x => mSettingsDocumentModel.ForceUpdateItem(x)
      );

      mSettingsDocumentModel.InvisibleItemList = newInvisibleSettings;
      IsModified = mSettingsDocumentModel.IsModified;
    }

    /// <summary>
    /// Rebuilds the view only when the editor reports that the template tag actually changed.
    /// </summary>
    public void TagAsTemplate(SettingsDocumentBaseItem settingItem, bool setTemplate)
    {
      if (mSettingsDocumentEditor.TagAsTemplate(settingItem, setTemplate))
      {
        RefreshViewInstance();
      }
    }

    public void EditSettingItemDescription(SettingsDocumentItem item)
    {
      if (mSettingsDocumentEditor.EditSelectedItemDescription(item))
      {
        RefreshViewInstance();
      }
    }

    /// <summary>
    /// Returns null when the document form is not registered; otherwise the form supplies the PSL
    /// bytes.
    /// </summary>
    public byte[] LoadPSL()
    {
      SettingsDocument settingsDocumentForm = FilesManager.OpenFiles[mFileProxy] as SettingsDocument;
      if (settingsDocumentForm == null)
      {
        return null;
      }

      return settingsDocumentForm.LoadPSL();
    }

    /// <summary>
    /// Returns false when the document form is not registered; otherwise the form's own save result
    /// is returned.
    /// </summary>
    public bool SavePSL(byte[] arr)
    {
      SettingsDocument settingsDocumentForm = FilesManager.OpenFiles[mFileProxy] as SettingsDocument;
      if (settingsDocumentForm == null)
      {
        return false;
      }

      return settingsDocumentForm.SavePSL(arr);
    }
  }
}
