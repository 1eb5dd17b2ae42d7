/*
 * Abstract background worker that writes disturbance records into files under ResultPath, in the
 * mode selected by WorkMode. OnDoWork dispatches the mode: Save and Extract write the single
 * record from GetSingleDRObject through OnSaveDR, LoadList calls OnLoadList, and ExtractAll loads
 * the list and then saves each record in turn after putting it in ContextObject. OnSaveDR builds a
 * unique file name from the record title, writes through mFile, and OperateOnSaveDRResult then
 * records the new .cfg file in mResultElements or deletes what was written. Derived classes supply
 * mFile, list loading and the record to save; the base class never assigns mFile.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Text;
using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.Data.Security;
using Studio.Settings;
using Studio.Settings.Properties;

namespace Studio.Data.Facade.Workers
{
  public abstract class ExtractDRWorker : AbstractExtractWorker
  {
    #region Constants
    /// <summary>
    /// ParseToDateTimeFormat tries these cultures in this order and keeps the first one whose exact
    /// parse succeeds.
    /// </summary>
    public static string[] SUPPORTED_CULTURES = { 
      "en-GB", 
      "de-DE", 
      "pl-PL",
      "es-ES", 
      "fr-FR",
      "ru-RU",
      "zh-CN"
      };
    #endregion

    #region Fields
    protected DataDevice                   mDevice;
    protected IFilesManager                mFilesManager;
    /// <summary>
    /// One writer object serves every save; OnSaveDR overwrites its path, name and format before
    /// each write.
    /// </summary>
    protected AFileDR                      mFile;
    #endregion

    #region Abstract methods
    /// <summary>
    /// Returns success; LoadList and ExtractAll call it, and Extract calls it after a successful
    /// write when RefreshListAfterSave is set.
    /// </summary>
    protected abstract bool OnLoadList();
    /// <summary>
    /// A null result makes OnSaveDR return false without writing anything.
    /// </summary>
    protected abstract IDisturbance GetSingleDRObject();
    #endregion

    #region Public Properties
    /// <summary>
    /// TitleToFileName tries these in order; with an empty list every title keeps its own text
    /// apart from the ':' and ',' replacement.
    /// </summary>
    protected List<string>               FileNameInputFormats { get; set; }
    protected string                     FileNameOutputFormat { get; set; }
    public object                        ContextObject        { get; set; }
    public IFileFolderProxy              FileFolderProxy      { get; private set; }
    public string                        FormatAsText         { get; set; }
    public DRWorkModeEnum                WorkMode             { get; set; }
    protected bool                       RefreshListAfterSave { get; set; }
    public bool                          AskForPredefinedComment { get; set; }
    protected bool                       ExtractMode          { get; set; }
    public bool                          Extracted            { get; set; }
    public ReadOnlyCollection<IDisturbance>        DRCollection         { get { return mFile.Collection.AsReadOnly(); } }
    /// <summary>
    /// Raw result of the last WriteSingleDR call, where 0 means success.
    /// </summary>
    protected int                        WriteSingleDRReturnCode { get; set; }
    #endregion

    #region Constructor
    protected ExtractDRWorker(string resultPath, IDataFacade facade, DataDevice device, IFileFolderProxy folderProxy, IFilesManager fileManger) :
      base(resultPath, facade)
    {
        mDevice = device;
      FileFolderProxy = folderProxy;

      mFilesManager = fileManger;      

      FileNameInputFormats = new List<string>();
      // The output format is read from the settings once, so changing the setting later does not
      // affect a worker that already exists.
      SetFilenameOutputFormat();
    }
    #endregion

    #region Private methods
    private void SetFilenameOutputFormat()
    {
      try
      {
        // Any other setting value, or an exception while reading the settings (which is logged),
        // selects the day-first pattern "dd.MM.yy HH.mm.ss.fff".
        switch (Studio.Settings.Properties.Settings.Default.ComtradeFileNameOutputFormat)
        {
          case ComtradeFileNameFormat.YYMMDD:
            FileNameOutputFormat = "yy.MM.dd HH.mm.ss.fff";
            break;
          case ComtradeFileNameFormat.YYYYMMDD:
            FileNameOutputFormat = "yyyy-MM-dd HH.mm.ss.fff";
            break;
          default:
            FileNameOutputFormat = "dd.MM.yy HH.mm.ss.fff";
            break;
        }
      }
      catch (Exception ex)
      {
        EventLogger.Instance.WriteException(ex);
        FileNameOutputFormat = "dd.MM.yy HH.mm.ss.fff";
      }
    }
    #endregion

    #region Protected methods
    /// <summary>
    /// The finally block makes the base cancel handling run even if ActionCanceled on the file
    /// throws.
    /// </summary>
    protected override void OnRunWorkerCanceled()
    {
      try
      {
        if (mFile != null)
          mFile.ActionCanceled(this, EventArgs.Empty);
      }
      finally
      {
        base.OnRunWorkerCanceled();
      }
    }

    /// <summary>
    /// Converts progress into a percentage, for example 30 of 120 reports 25; events arriving while
    /// the worker is not busy are dropped.
    /// </summary>
    protected void OnFileProgressChanged(object sender, AProgressMonitorEventArgs arg)
    {
      if (IsBusy)
        ReportProgress((int) (arg.ProgressCurrent * 100 / arg.ProgressMax));
    }
    #endregion

    #region Event handler overrided methods
    protected override void OnDoWork(DoWorkEventArgs e)
    {
      AErrorListWrapper   errorListWrapper;

      base.OnDoWork(e);
      // The error list comes from the device's driver manager with the CID source and is used only
      // in Extract mode.
      errorListWrapper = this.DataFacade.Drivers.GetManager(mDevice).GetErrorListWrapper(AErrorListWrapper.ErrorListSource.FromCID);
      // Cancel state is cleared on both the worker and the file, so a cancel from an earlier run
      // does not stop this one.
      Canceled = false;
      if (mFile != null)
        mFile.ResetCancel();

      switch (WorkMode)
      {
        case DRWorkModeEnum.Save:
          ExtractMode = false;

          // Clearing the results means only files written in this run are reported.
          mResultElements.Clear();

          Succeeded = OnSaveDR(ExtractMode);
          break;

        case DRWorkModeEnum.Extract:
          ExtractMode = true;
          // Initialising the error list before the write and filling it afterwards brackets the
          // extraction, so the resulting Errors relate to this write.
          errorListWrapper.InitErrorList();

          mResultElements.Clear();
              
          Succeeded = OnSaveDR(ExtractMode);

          errorListWrapper.FillErrorList();
              
          AErrorList errorList = errorListWrapper.Errors;

          // Extracted is false only when the write succeeded but the error list is not empty; a
          // failed write leaves it true.
          Extracted = true;
          if (Succeeded && errorList.Count > 0)
          {
            Extracted = false;
          }

          // When a refresh is requested, the final success is the result of reloading the list
          // rather than of the write.
          if (Succeeded && RefreshListAfterSave)
          {
            Succeeded = OnLoadList();
          }
          break;
        case DRWorkModeEnum.LoadList:
          ExtractMode = false;
          Succeeded = OnLoadList();

          break;
        case DRWorkModeEnum.ExtractAll:
          // ExtractAll passes false to each OnSaveDR, the same flag as Save mode.
          ExtractMode = false;
          Succeeded = OnLoadList();
          if (Succeeded)
          {
            ReadOnlyCollection<IDisturbance> collection = DRCollection;
            int collectionLength = collection.Count;
            // With no records and no cancel, the worker shows a message, suppresses the normal
            // completion handling and leaves Status unchanged.
            if (collectionLength == 0 && !Canceled)
            {
              SuppressOperationComplete = true;
              ChangeMessage(string.Format("{0}.", LanguageResources.GetString("NoDisturbanceRecordsFound")));
              return;
            }

            // at least one record extracted successfully
            var recordFlag = false;
            var lastExtractCompleted = false;

            // The loop bound is reread after every save, so the loop follows changes to the
            // collection.
            for (int i = 0; i < collectionLength; i++)
            {
              // GetSingleDRObject in the derived class is the source of the record OnSaveDR
              // writes, and ContextObject carries the current one.
              ContextObject = collection[i];
             
              // save dr
              lastExtractCompleted = OnSaveDR(ExtractMode);
              // The first failed save ends the loop.
              if (!lastExtractCompleted)
              {
                break;
              }

              recordFlag = true;

              // to optimize the process:
              // check the modificiation of the original collection - actually only for ModbusManager, IecWatchFileDrWrapper
              collection = DRCollection;
              collectionLength = collection.Count;

              // Cancellation is checked only after a successful save; a save interrupted by cancel
              // has already returned false.
              if (Canceled)
              {
                break;
              }
            }
            // Outcome mapping: with three records, saving two and failing the third gives
            // SuccessWithWarning, failing the first gives Error, and saving all three or stopping
            // on cancel after a successful save gives Success. An empty collection when canceled
            // skips the loop and gives Error.
            if (!lastExtractCompleted)
            {
              if (recordFlag)
              {
                Succeeded = true;
                Status = BackgroundOperationStatus.SuccessWithWarning;
              }
              else
              {
                Succeeded = false;
                Status = BackgroundOperationStatus.Error;
              }
            }
            else
            {
              Succeeded = true;
              Status = BackgroundOperationStatus.Success;
            }
          }
          break;
      }

    }
    #endregion

    #region DR methods
    /// <summary>
    /// Returns false without writing when there is no record or no ResultPath, when the path is too
    /// long (with a message), or when the write throws (the exception is logged); otherwise the
    /// result comes from OperateOnSaveDRResult.
    /// </summary>
    protected bool OnSaveDR(bool extract)
    {
      IDisturbance singleDisturbanceObject = GetSingleDRObject();
      if (singleDisturbanceObject == null)
      {
        return false;
      }

      if (string.IsNullOrEmpty(ResultPath))
      {
        return false;
      }

      string filename = EstablishDRFileName(singleDisturbanceObject.Title);

      // check if the path length is valid
      if (Path.Combine(ResultPath, filename).Length > FileUtilities.MAX_FILE_PATH)
      {
        ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("OperationFail"), LanguageResources.GetString("PathIsTooLong")));
        return false;
      }

      // Clears any cancel left on the shared file from the previous record in ExtractAll.
      mFile.ResetCancel();

      mFile.FilePath                  = ResultPath;
      mFile.FileName                  = filename;
      mFile.FileFormatAsText          = FormatAsText;

      try
      {
        ChangeMessage(string.Format("{0}: {1}.{2}", LanguageResources.GetString("File"), mFile.FileName, "cfg"));

        WriteSingleDRReturnCode = mFile.WriteSingleDR(singleDisturbanceObject, extract);
        bool writeSingleDRStatus = WriteSingleDRReturnCode == 0;

        // Canceled is read after the write, so a cancel that arrived during the write reaches the
        // result check.
        return OperateOnSaveDRResult(mFile, writeSingleDRStatus, Canceled);
      }
      catch (Exception ex)
      {
        EventLogger.Instance.WriteException(ex);
      }
      return false;
    }

    /// <summary>
    /// A missing .cfg file returns false, with a failure message unless canceled. A successful
    /// write that was not canceled adds the file to the results and returns true. Any other case
    /// deletes what was written and returns false, showing a message only when the write itself
    /// failed.
    /// </summary>
    protected virtual bool OperateOnSaveDRResult(AFileDR file, bool writeSingleDRStatus, bool canceled)
    {
      if (!System.IO.File.Exists(Path.Combine(file.FilePath, file.FileName + ".cfg")))
      {
        if (!canceled)
        {
          ChangeMessage(
            string.Format("{0} {1}.{2} : {3}",
              LanguageResources.GetString("Extracting"),
              file.FileName,
              "cfg",
              LanguageResources.GetString("OperationFail")));
        }
        return false;
      }

      if (writeSingleDRStatus && !canceled)
      {
        AddNewDataFile(file.FileName);
      }
      else
      {
        if (!writeSingleDRStatus)       
        {
          ChangeMessage(
            string.Format("{0} {1}.{2} : {3}",
              LanguageResources.GetString("Extracting"),
              file.FileName,
              "cfg",
              LanguageResources.GetString("OperationFail")));
        }

        OnSaveDRCleanup(file);
        writeSingleDRStatus = false;
      }
      return writeSingleDRStatus;
    }

    /// <summary>
    /// Related files are removed through the files manager using the device protocol, and then the
    /// .cfg file itself; nothing is deleted when the folder does not exist.
    /// </summary>
    protected virtual void OnSaveDRCleanup(AFileDR file)
    {
      string filename = Path.Combine(file.FilePath, file.FileName + ".cfg");
      int devProtocol = FileFolderProxy.TypedData.ProtocolType;

      if (Directory.Exists(file.FilePath))
      {
        mFilesManager.DeleteRelatedFiles(filename, devProtocol);

        System.IO.File.Delete(filename);
      }
    }

    protected virtual void AddNewDataFile(string name)
    {
      string fileNameWithExtension = name + ".cfg";

      // The new entry gets id -1, today's date as text and the proxy's folder data as its parent.
      DataFile newDataFile = new DataFile(-1, fileNameWithExtension, DateTime.Today.ToString(), FileFolderProxy.Data);

      mResultElements.Add(newDataFile);
    }

    /// <summary>
    /// The numbered suffix is always added, even when no file exists yet: if "X.000.cfg" and
    /// "X.001.cfg" exist, the result is "X.002".
    /// </summary>
    public virtual string EstablishDRFileName(string title)
    {
      string result = TitleToFileName(title);

      string trytypath = Path.Combine(ResultPath, result);

      int j = 0;
      while (System.IO.File.Exists(string.Format("{0}{1}.cfg", trytypath, GetFileSufix(j))))
      {
        j++;
      }

      result += GetFileSufix(j);

      return result;
    }

    /// <summary>
    /// The first format that parses the title wins, and its reformatted text is trimmed. If none
    /// parses, ':' and ',' become '.', and that text is returned untrimmed.
    /// </summary>
    protected virtual string TitleToFileName(string name)
    {
      string res = string.Empty;

      foreach (string toParse in FileNameInputFormats)
      {
        if (!string.IsNullOrEmpty(toParse))
        {
          res = ParseToDateTimeFormat(name, toParse);
          if (!string.IsNullOrEmpty(res))
            break;
        }
      }

      // could not parse from one format then use original name
      if (string.IsNullOrEmpty(res))
      {
        res = name;
        return res.Replace(':', '.').Replace(',', '.');
      }

      return res.Trim();
    }

    /// <summary>
    /// Tries each culture with an exact parse of the trimmed name. A failure moves on to the next
    /// culture, the first success is formatted with FileNameOutputFormat, and if every culture
    /// fails the result is an empty string.
    /// </summary>
    private string ParseToDateTimeFormat(string inputName, string inputFormat)
    {
      string                  res = string.Empty;

      foreach (string culture in SUPPORTED_CULTURES)
      {
        try
        {
          res = DateTime.ParseExact(inputName.Trim(), inputFormat, CultureInfo.GetCultureInfo(culture)).ToString(FileNameOutputFormat);
        }
        catch (Exception)
        {
          continue;
        }
        break;
      }

      return res;
    }

    /// <summary>
    /// Pads the index to at least three digits: 5 gives ".005", 42 gives ".042", 123 gives ".123",
    /// and 1000 gives ".1000".
    /// </summary>
    protected string GetFileSufix(int idx)
    {
      var tmp = new StringBuilder();

      tmp.Append(".");

      if (idx < 100)
      {
        tmp.Append("0");
      }

      if (idx < 10)
      {
        tmp.Append("0");
      }

      tmp.Append(idx.ToString());

      return tmp.ToString();
    }
    #endregion
  }
}
