/*
 * Imports settings from an external XLS or XML template into a device settings file as a
 * background operation. ImportSettingsFile gets a settings-file wrapper from the driver manager
 * for the proxy's protocol and reads it, with progress and cancellation wired to this worker. It
 * then runs the importer that matches the format and writes the file back only when the import
 * succeeds. Import subscribes the worker's cancel, progress, warning and user-choice handlers to
 * the importer for the length of the call, and the status ids set along the way choose the
 * success, failure or cancel message.
 */
using System;
using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Facade.Settings.Import;
using Studio.Data.Facade.Settings.Import.Xls;
using Studio.Data.Facade.Settings.Import.Xml;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using Studio.Data.Driver.File;
using Studio.Settings;

namespace Studio.Data.Facade.Workers
{
  public class ImportSettingsFileWorker : BackgroundOperation
  {
    private IFileProxy                  mProxy;
    private IDataFacade                 mDataFacade;
    private string                      mPath;
    private ImportFormat                mFormat;

    /// <summary>
    /// path is the template to import from (it becomes InputFilePath); fileProxy identifies the
    /// settings file that receives the data.
    /// </summary>
    public ImportSettingsFileWorker(IDataFacade dataFacade, IFileProxy fileProxy, string path, ImportFormat format)
    {
      mDataFacade         = dataFacade;
      mProxy              = fileProxy;
      mPath               = path;
      mFormat             = format;
    }

    /// <summary>
    /// Any exception escaping the import is discarded here, and base.OnDoWork still runs through
    /// finally.
    /// </summary>
    protected override void OnDoWork(DoWorkEventArgs e)
    {
      try
      {
        ImportSettingsFile();
      }
      catch (Exception)
      {}
      finally
      {
        base.OnDoWork(e);
      }
    }

    protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
    {
      try
      {
        // The success id is set on every completion, before the base handler runs.
        StatusSuccessId = "ImportSuccessful";
      }
      finally
      {
        base.OnRunWorkerCompleted(e);
      }
    }

    protected override void OnRunWorkerCanceled()
    {
      // The cancel id is set after the base cancel handling has run.
      base.OnRunWorkerCanceled();
      StatusErrorId = "ImportCancelled";
    }

    private void OnFileSettingsProgressChanged(object sender, AProgressMonitorEventArgs e)
    {
      if (IsBusy)
        ReportProgress((int) (e.ProgressCurrent * 100 / e.ProgressMax));
    }

    private AFileSetting GetSettingsFile()
    {
      // Device and folder are looked up among the proxy's parents; the folder's type id selects
      // the folder kind for the wrapper.
      DataDevice      device = mProxy.TypedData.GetFirstParentByType<DataDevice>();
      DataFileFolder  folder = mProxy.TypedData.GetFirstParentByType<DataFileFolder>();

      object          fileHandler;

      fileHandler = mDataFacade.Drivers.GetManager(mProxy.TypedData.ProtocolType).GetFileWrapper(mProxy.Path, device, (FileFolderEnum)folder.FolderTypeId, true);

      if (fileHandler == null)
      {
        ChangeMessage(string.Format(LanguageResources.GetString("FileXDoesNotExist"), mProxy.Name));
        Succeeded = false;
        return null;
      }

      // A wrapper that is not a settings file is disposed when it can be, and is reported with the
      // same "does not exist" message as a missing one.
      AFileSetting setting = fileHandler as AFileSetting;

      if (setting == null)
      {
        if (fileHandler is IDisposable)
          ((IDisposable)fileHandler).Dispose();
        
        ChangeMessage(string.Format(LanguageResources.GetString("FileXDoesNotExist"), mProxy.Name));
        Succeeded = false;
        return null;
      }

      return setting;
    }

    private void ImportSettingsFile()
    {
      ImporterProperties      importerProeprties;
      
      // The using block disposes the settings file on every exit, and an early return on null is
      // allowed because using skips Dispose for a null reference.
      using (AFileSetting setting = GetSettingsFile())
      {
        if (setting == null)
          return;
        ChangeMessage(LanguageResources.GetString("Open") + "...");
        // Casting is done in order to access the non overrided method Read without any parameters.
        setting.ProgressChanged += OnFileSettingsProgressChanged;
        // Subscribing for the length of Read lets a cancel on the worker reach the file while it
        // is being read.
        OperationCanceled       += setting.ActionCanceled;

        // A return value of 0 from Read means success.
        bool returnCode = ((AFileIO)setting).Read() == 0;

        setting.ProgressChanged -= OnFileSettingsProgressChanged;
        OperationCanceled       -= setting.ActionCanceled;

        if (!returnCode)
        {
          ChangeMessage(LanguageResources.GetString("CannotReadFile"));
          Succeeded = false;
          StatusErrorId = "CannotReadFile";
          return;
        }

        // A cancel after reading stops the import without writing the file or setting a failure
        // id.
        if (Canceled)
          return;

        if (mFormat == ImportFormat.Xml)
          ChangeMessage(LanguageResources.GetString("XmlTemplateImportInProgress") + "...");
        else
          ChangeMessage(LanguageResources.GetString("ExcelTemplateImportInProgress") + "...");
        
        importerProeprties = new ImporterProperties();
        importerProeprties.InputFilePath = mPath;
        importerProeprties.SettingsFile  = setting;

        // Protocol and device model go to the importer only when both a parent folder and its
        // device are found.
        DataDevice dataDevice = null;
        DataFileFolder dataFileFolder = mProxy.TypedData.GetFirstParentByType<DataFileFolder>();
        if (dataFileFolder != null)
        {
            dataDevice = dataFileFolder.GetFirstParentByType<DataDevice>();
            if (dataDevice != null)
            {
                importerProeprties.ProtocolType = (ProtocolTypeEnum)dataDevice.ProtocolType;
                importerProeprties.DeviceFullModel = dataDevice.PresentedModel;
            }
        }

        try
        {
          switch (mFormat)
          {
          case ImportFormat.Xls:
            Succeeded = Import(new XlsImporter(importerProeprties));
            break;
          case ImportFormat.Xml:
            Succeeded = Import(new XmlImporter(importerProeprties));
            break;
          }
          // The settings file is written back only after a successful import. Exceptions from the
          // importer or from ForceWrite are logged and count as failure.
          if (Succeeded)
            setting.ForceWrite();
        }
        catch (Exception ex)
        {
          EventLogger.Instance.WriteException(ex);
          Succeeded = false;
        }
        if (!Succeeded)
          StatusErrorId = "ImportFailed";
      }
    }

    /// <summary>
    /// Connects the worker to the importer for one Import call and disconnects everything
    /// afterwards, returning the importer's result.
    /// </summary>
    private bool Import(AbstractImporter importer)
    {
      bool                    res;

      OperationCanceled       += importer.CancelOperation;
      importer.ProgressChanged  += ReportProgress;
      importer.ImportWarning    += ChangeMessage;
      importer.WaitForUserChoice  += WaitForUserChoice;

      res = importer.Import();

      OperationCanceled       -= importer.CancelOperation;
      importer.ProgressChanged  -= ReportProgress;
      importer.ImportWarning    -= ChangeMessage;
      importer.WaitForUserChoice  -= WaitForUserChoice;

      return res;
    }
    
  }
}
