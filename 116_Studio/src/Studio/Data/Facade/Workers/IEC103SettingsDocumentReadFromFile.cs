/*
 * Reads an IEC 103 settings file on a background worker and then shows the outcome in the settings
 * document view. OnDoWork validates the file, reads it (using a data model path when the
 * document's folder holds one) and turns the read code into WorkerReadError flags.
 * OnRunWorkerCompleted turns those flags, or a cancellation, into the view state. A static
 * semaphore shared by every instance serialises reads and the handing of read data to the view.
 */
using System.Windows.Forms;
using Studio.View.Module.Document;
using Studio.Data.Library;
using Studio.Data.Model;
using System.Threading;
using Studio.View.Module.Document.SettingsDocumentWorkers.Validators;
using Studio.View.Module.Document.SettingsDocumentWorkers.Enums;
using Studio.Logger;
using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Driver.File.Iec103;
using Studio.Data.Driver.File;

namespace Studio.Data.Facade.Workers
{
 internal class IEC103SettingsDocumentReadFromFile : SettingsDocumentFileWorkerWithMessages
 {
  private static readonly Semaphore IEC103SettingsFileSemaphore = new Semaphore(1, 1);
  private WorkerReadError mWorkStatus;
  private SettingsDocument mViewInstance;
  private SettingsFileValidator mSettingsFileValidator;

  private MarkAsNonModified markAsNonModifiedMethod;

  public IEC103SettingsDocumentReadFromFile(AIec103File fileWrapper, ISettingsDocumentView viewInstance,
   SettingsFileValidator settingsFileValidator, MarkAsNonModified markAsNonModified)
   : base(fileWrapper, ((SettingsDocument)viewInstance).SetProgress)
  {
   mViewInstance = (SettingsDocument)viewInstance;
   mViewInstance.SetupCancel(Cancel);
   mSettingsFileValidator = settingsFileValidator;
   markAsNonModifiedMethod = markAsNonModified;
  }

  protected override void OnDoWork(DoWorkEventArgs e)
  {
   mWorkStatus = WorkerReadError.None;

   this.BindSettingsFileWithProgress(true);

   int result = -1;

   try {
    // The validator may set flags itself; when it fails, no read happens and result stays -1.
    if (mSettingsFileValidator.Check(ref mWorkStatus)) {
     IEC103SettingsFileSemaphore.WaitOne();

     try {
      var settingsFile = FileSetting as AIec103File;
      if (mViewInstance.FileProxy.Data != null) {
       var settingsFolder = mViewInstance.FileProxy.Data.GetFirstParentByType<Studio.Data.Model.Configuration.DataFileFolder>();
       if (settingsFolder != null) {
        string dataModelPath = null;
        if (TryToFindDataModelPath(settingsFolder.Elements, ref dataModelPath))
         result = settingsFile.Read(dataModelPath);
        else
         result = settingsFile.Read();
       } else {
        result = settingsFile.Read(); 
       }
      } else {
       result = settingsFile.Read();
      }

      switch (result) {
       case 0:
        break;
       case -503:
        mWorkStatus |= WorkerReadError.TransmissionTresholdHit;
        break;
       case 10: // FILE_NOT_FOUND:
        mWorkStatus |= WorkerReadError.FileNotFound;
        break;
      
       default:
        mWorkStatus |= WorkerReadError.GenericError;
        break;
      }
     } finally {
      IEC103SettingsFileSemaphore.Release();
     }
    }
   } catch (System.Exception ex) {
    // The left operand is read before the assignment, so earlier flags survive: with FileNotFound
    // set, the status becomes FileNotFound | GenericError.
    mWorkStatus = mWorkStatus | (mWorkStatus = WorkerReadError.GenericError);
    Studio.Logger.EventLogger.Instance.WriteException(ex);
   } finally {
    // Setting e.Cancel makes the completion handler see Cancelled whatever the read returned.
    if (CancellationPending)
     e.Cancel = true;

    e.Result = result;
   }

   base.OnDoWork(e);
  }

  protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
  {
   string message = string.Empty;
   int result = -1;
   var isCancelled = false;
   if (!e.Cancelled) {
    // Any error flag gives a message and a failed view state, as result stays -1; only a clean
    // read shows data and marks the document unmodified.
    if (mWorkStatus != WorkerReadError.None) {
     message = StatusToMessage(mWorkStatus);
    } else {
     IEC103SettingsFileSemaphore.WaitOne();
     try {
      result = 0;
      mViewInstance.ShowData(FileSetting.UserHeaderDescription, FileSetting.SettingsCollection);
      if (markAsNonModifiedMethod != null) {
       markAsNonModifiedMethod();
      }
     } finally {
      IEC103SettingsFileSemaphore.Release();
     }
    }
   } else {
    message = LanguageResources.GetString("OperationAborted");
    isCancelled = true;
    result = -1;
   }

   var settingsFile = FileSetting as AIec103File;
   if (settingsFile != null)
    settingsFile.ResetCancel();

   mViewInstance.SetViewState(result == 0, message, true);

   if (isCancelled) {
    mViewInstance.Close();
   }

   this.BindSettingsFileWithProgress(false);
   base.OnRunWorkerCompleted(e);
  }

  /// <summary>
  /// Takes the first Iec103DataModel file; with none, returns false and leaves dataModelPath
  /// untouched.
  /// </summary>
  private bool TryToFindDataModelPath(IElementCollection settingsFolderColection, ref string dataModelPath)
  {
   var result = false;
   foreach (Studio.Data.Model.Configuration.DataFile item in settingsFolderColection) {
    if (item.DataFileType == DataFileType.Iec103DataModel) {
     dataModelPath = FileUtilities.GetFullPath(item);
     result = true;
     break;
    }
   }
   return result;
  }
 }
}
