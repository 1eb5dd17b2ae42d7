/*
 * Coordinates setting files and conversion templates for a conversion, raising progress events and
 * gathering the errors of every object it drives. Loaded files sit in a dictionary keyed by
 * SettingFileType, and item lookups are routed to a file by the id's ItemSource. LoadFile takes a
 * path through unit initialisation, an existence check, format detection and creation in
 * CreateFile, then LoadSettings, an optional setting-name template and LoadSettingNames.
 * Translation dictionaries are built on demand and cached by language and firmware version. Public
 * operations call ClearErrors first, so the error list describes only the latest call.
 */
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.Interface.Progress;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Interface.SettingFiles.Translations;
using Lorvenia.SettingConverter.Progress;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Units;
using Lorvenia.SettingConverter.SettingFiles.Matrices;
using Lorvenia.SettingConverter.SettingFiles.Translations;
using NLog;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace Lorvenia.SettingConverter.SettingFiles
{
  public class SettingFileManager : OperationProgress, ISettingFileManager
  {
    /// <summary>
    /// Supplies the directories, schema paths, language and VelraBex flag used by every lookup
    /// here.
    /// </summary>
    private readonly IConverterSettings converterSettings;

    public string InputFilePath { get; set; }

    public string DefaultFilePath { get; set; }

    public string OutputFilePath { get; set; }

    public SettingFile InputFile
    {
      // Each role property reads its slot with "as". An empty slot, or an object of another type,
      // reads as null rather than throwing.
      get { return files[SettingFileType.Input] as SettingFile; }
      private set { files[SettingFileType.Input] = value; }
    }

    public VampsetFile DefaultFile
    {
      get { return files[SettingFileType.Default] as VampsetFile; }
      private set { files[SettingFileType.Default] = value; }
    }

    public VampsetFile OutputFile
    {
      get { return files[SettingFileType.Output] as VampsetFile; }
      private set { files[SettingFileType.Output] = value; }
    }

    public SettingFile Variables
    {
      get { return files[SettingFileType.Variable] as SettingFile; }
      private set { files[SettingFileType.Variable] = value; }
    }

    public ConversionTemplate ConversionTemplate { get; }

    public bool VelraBexInstalled => converterSettings.VelraBexInstalled;

    /// <summary>
    /// All five roles are present from the start with null values. The indexer reads in the role
    /// properties therefore never hit a missing key, and ContainsKey checks only fail for an
    /// ItemSource outside these five.
    /// </summary>
    private readonly Dictionary<SettingFileType, ISettingFile> files = new Dictionary<SettingFileType, ISettingFile>
    {
      { SettingFileType.Input, null },
      { SettingFileType.Default, null },
      { SettingFileType.Output, null },
      { SettingFileType.Variable, null },
      { SettingFileType.Template, null },
    };

    /// <summary>
    /// A cache of translation dictionaries, filled by GetTranslationDictionary.
    /// </summary>
    private readonly List<ITranslationDictionary> translationDictionaries = new List<ITranslationDictionary>();

    /// <summary>
    /// The constructor.
    /// </summary>
    public SettingFileManager(IConverterSettings converterSettings)
    {
      this.converterSettings = converterSettings;
      ConversionTemplate = new ConversionTemplate();
      // The Variable slot holds the same ConversionTemplate object. Loading a conversion template
      // therefore also changes what Variable-sourced lookups return.
      Variables = ConversionTemplate;
      // ClearErrors runs before the three initialisations, so their errors remain visible until
      // the next public call clears them. Their return values are not checked here.
      ClearErrors();
      LoadUnits();
      LoadTranslationExclusions();
      LoadConversionTemplateVersions();
    }

    /// <summary>
    /// The constructor.
    /// </summary>
    public SettingFileManager() : this(new ConverterSettings())
    {             
    }
    
    /// <summary>
    /// Scans the templates directory and all subfolders for *.xml, loading each file into a fresh
    /// ConversionTemplate. Only files that load contribute their Info, but errors from every file
    /// are kept.
    /// </summary>
    public IEnumerable<IConversionTemplateInfo> GetConversionTemplateList()
    {
      Loggers.MethodStartedDebug(nameof(SettingFileManager), nameof(GetConversionTemplateList));

      var stopWatch = new Stopwatch();
      stopWatch.Start();

      ClearErrors();

      var conversionTemplates = new List<IConversionTemplateInfo>();
      try
      {
        foreach (var filePath in Directory.GetFiles(converterSettings.ConversionTemplatesDir, "*.xml", SearchOption.AllDirectories))
        {
          // An exception from one file is recorded and the scan moves on to the next file.
          try
          {
            var conversionTemplate = new ConversionTemplate();
            if (conversionTemplate.Load(filePath, converterSettings.ConversionTemplateSchemaFilePath))
            {
              conversionTemplates.Add(conversionTemplate.Info);
              conversionTemplate.Info.Log(LogLevel.Debug);
            }

            AddErrors(conversionTemplate);
          }
          catch (Exception e)
          {
            AddException(Resources.AnExceptionOccurredWhileReadingTheFile, filePath, e.Message);
          }
        }
      }
      catch (Exception e)
      {
        // If listing the directory throws, the loop never starts and an empty list is returned
        // with that exception recorded.
        AddException(Resources.AnExceptionOccurredWhileReadingTheDirectory, converterSettings.ConversionTemplatesDir, e.Message);
      }

      Loggers.Info("Conversion templates : {0} file(s).", conversionTemplates.Count);

      stopWatch.Stop();

      Loggers.MethodErrorsDebug(nameof(SettingFileManager), nameof(GetConversionTemplateList), this);
      Loggers.MethodCompletedDebug(nameof(SettingFileManager), nameof(GetConversionTemplateList), this);
      Loggers.MethodExecutionTimeDebug(nameof(SettingFileManager), nameof(GetConversionTemplateList), stopWatch.Elapsed);

      return conversionTemplates;
    }

    /// <summary>
    /// Checks the file against the schema using the shared ConversionTemplate, with progress over
    /// the range 0–100. A missing file returns false at once, with no stage events raised.
    /// </summary>
    public bool ValidateConversionTemplate(string filePath)
    {
      Loggers.MethodStartedDebug(nameof(SettingFileManager), nameof(ValidateConversionTemplate));
      Loggers.MethodArgumentDebug(nameof(SettingFileManager), nameof(ValidateConversionTemplate), nameof(filePath), filePath);
      
      var stopWatch = new Stopwatch();
      stopWatch.Start();

      ClearErrors();

      if (!File.Exists(filePath))
      {
        AddError(Resources.FileDoesNotExist, filePath);

        stopWatch.Stop();
        Loggers.MethodErrorsDebug(nameof(SettingFileManager), nameof(ValidateConversionTemplate), this);
        Loggers.MethodCompletedDebug(nameof(SettingFileManager), nameof(ValidateConversionTemplate), false);
        Loggers.MethodExecutionTimeDebug(nameof(SettingFileManager), nameof(ValidateConversionTemplate), stopWatch.Elapsed);
        return false;
      }

      SetRange(0, 100);
      OnOperationStageStarted(new OperationStartedEventArgs(Resources.ValidatingConversionTemplateStarted, filePath));

      // Subscribing around the call forwards the template's progress to this manager's listeners.
      // Unsubscribing afterwards stops later operations from double-reporting.
      Subscribe(ConversionTemplate);
      var success = ConversionTemplate.ValidateAgainstSchema(filePath);
      UnSubscribe(ConversionTemplate);

      AddErrors(ConversionTemplate);

      OnOperationStageCompleted(new OperationCompletedEventArgs(Resources.ValidatingConversionTemplateCompleted, filePath));

      stopWatch.Stop();

      Loggers.MethodErrorsDebug(nameof(SettingFileManager), nameof(ValidateConversionTemplate), this);
      Loggers.MethodCompletedDebug(nameof(SettingFileManager), nameof(ValidateConversionTemplate), success);
      Loggers.MethodExecutionTimeDebug(nameof(SettingFileManager), nameof(ValidateConversionTemplate), stopWatch.Elapsed);

      return success;
    }

    /// <summary>
    /// Loads into the shared ConversionTemplate and passes this manager, so the template can
    /// resolve items through GetSetting and the related lookups.
    /// </summary>
    public bool LoadConversionTemplate(string filePath)
    {
      Loggers.MethodStartedDebug(nameof(SettingFileManager), nameof(LoadConversionTemplate));
      Loggers.MethodArgumentDebug(nameof(SettingFileManager), nameof(LoadConversionTemplate), nameof(filePath), filePath);

      var stopWatch = new Stopwatch();
      stopWatch.Start();

      ClearErrors();

      if (!File.Exists(filePath))
      {
        AddError(Resources.FileDoesNotExist, filePath);

        stopWatch.Stop();
        Loggers.MethodErrorsDebug(nameof(SettingFileManager), nameof(LoadConversionTemplate), this);
        Loggers.MethodCompletedDebug(nameof(SettingFileManager), nameof(LoadConversionTemplate), false);
        Loggers.MethodExecutionTimeDebug(nameof(SettingFileManager), nameof(LoadConversionTemplate), stopWatch.Elapsed);
        return false;
      }

      SetRange(0, 100);
      OnOperationStageStarted(new OperationStartedEventArgs(Resources.LoadingConversionTemplateStarted, filePath));

      Subscribe(ConversionTemplate);
      var success = ConversionTemplate.Load(filePath, converterSettings.ConversionTemplateSchemaFilePath, this);
      UnSubscribe(ConversionTemplate);

      AddErrors(ConversionTemplate);

      OnOperationStageCompleted(new OperationCompletedEventArgs(Resources.LoadingConversionTemplateCompleted, filePath));

      stopWatch.Stop();

      Loggers.MethodErrorsDebug(nameof(SettingFileManager), nameof(LoadConversionTemplate), this);
      Loggers.MethodCompletedDebug(nameof(SettingFileManager), nameof(LoadConversionTemplate), success);
      Loggers.MethodExecutionTimeDebug(nameof(SettingFileManager), nameof(LoadConversionTemplate), stopWatch.Elapsed);

      return success;
    }

    /// <summary>
    /// Returns the loaded file, or null on any failure. Units are initialised again on every call,
    /// and a failure there returns null before the file is even checked.
    /// </summary>
    public SettingFile LoadFile(string filePath, SettingFileType fileType)
    {
      Loggers.MethodStartedDebug(nameof(SettingFileManager), nameof(LoadFile));
      Loggers.MethodArgumentDebug(nameof(SettingFileManager), nameof(LoadFile), nameof(filePath), filePath);
      Loggers.MethodArgumentDebug(nameof(SettingFileManager), nameof(LoadFile), nameof(fileType), fileType.ToString());

      var stopWatch = new Stopwatch();
      stopWatch.Start();

      ClearErrors();

      if (!LoadUnits())
      {
        return null;
      }

      if (!File.Exists(filePath))
      {
        AddError(Resources.FileDoesNotExist, filePath);

        stopWatch.Stop();
        Loggers.MethodErrorsDebug(nameof(SettingFileManager), nameof(LoadFile), this);
        Loggers.MethodCompletedInfo(nameof(SettingFileManager), nameof(LoadFile), false);
        Loggers.MethodExecutionTimeDebug(nameof(SettingFileManager), nameof(LoadFile), stopWatch.Elapsed);
        return null;
      }

      OnOperationStageStarted(new OperationStartedEventArgs(Resources.LoadingSettingFileStarted, filePath));

      // A null here means the format is unknown, or the format does not fit the requested role. No
      // settings are read, and the stage still completes with a null result.
      SettingFile settingFile = CreateFile(filePath, fileType);
      if (settingFile != null)
      {
        Subscribe(settingFile);

        var success = settingFile.LoadSettings();
        if (success)
        {
          // A setting-name template is optional. If none fits the device, success is kept and the
          // step is skipped.
          var settingTemplate = GetSettingTemplate(settingFile.Device);
          if (settingTemplate != null)
          {
            success = settingFile.LoadSettingsTemplate(settingTemplate.FilePath, settingTemplate.SchemaFilePath);
          }
        }
        if (success)
        {
          success = settingFile.LoadSettingNames();
        }

        // The file's errors are collected whether or not loading succeeded, so a null result still
        // reports why it failed.
        UnSubscribe(settingFile);

        AddErrors(settingFile);

        if (!success)
        {
          settingFile = null;
        }
      }

      OnOperationStageCompleted(new OperationCompletedEventArgs(Resources.LoadingSettingFileCompleted, filePath));

      stopWatch.Stop();

      Loggers.MethodErrorsDebug(nameof(SettingFileManager), nameof(LoadFile), this);
      Loggers.MethodCompletedDebug(nameof(SettingFileManager), nameof(LoadFile), settingFile != null);
      Loggers.MethodExecutionTimeDebug(nameof(SettingFileManager), nameof(LoadFile), stopWatch.Elapsed);

      return settingFile;
    }

    public bool LoadInputFile(string filePath)
    {
      SetRange(0, 100);

      // The path is stored even if loading fails, and on failure the Input slot becomes null.
      InputFilePath = filePath;

      InputFile = LoadFile(filePath, SettingFileType.Input);
      return InputFile != null;
    }

    public bool LoadDefaultFile(string filePath)
    {
      SetRange(0, 100);

      DefaultFilePath = filePath;

      DefaultFile = LoadFile(filePath, SettingFileType.Default) as VampsetFile;
      return DefaultFile != null;
    }

    public bool LoadOutputFile(string filePath)
    {
      SetRange(0, 100);

      OutputFilePath = filePath;

      OutputFile = LoadFile(filePath, SettingFileType.Output) as VampsetFile;
      return OutputFile != null;
    }

    /// <summary>
    /// Expects OutputFile to have been loaded by LoadOutputFile beforehand. Its save errors are
    /// copied into this manager's errors.
    /// </summary>
    public bool SaveOutputFile(string filePath)
    {
      Loggers.MethodStartedDebug(nameof(SettingFileManager), nameof(SaveOutputFile));
      Loggers.MethodArgumentDebug(nameof(SettingFileManager), nameof(SaveOutputFile), nameof(filePath), filePath);
      
      var stopWatch = new Stopwatch();
      stopWatch.Start();

      ClearErrors();

      SetRange(0, 100);

      Subscribe(OutputFile);
      var success = OutputFile.SaveSettings(filePath);
      UnSubscribe(OutputFile);

      AddErrors(OutputFile);

      stopWatch.Stop();

      Loggers.MethodErrorsDebug(nameof(SettingFileManager), nameof(SaveOutputFile), this);
      Loggers.MethodCompletedDebug(nameof(SettingFileManager), nameof(SaveOutputFile), success);
      Loggers.MethodExecutionTimeDebug(nameof(SettingFileManager), nameof(SaveOutputFile), stopWatch.Elapsed);

      return success;
    }

    /// <summary>
    /// These lookups return an empty string or null in two cases: the ItemSource is not one of the
    /// five roles, or its slot is not loaded yet (through ?.).
    /// </summary>
    public string GetFilePrefix(IItemId id)
    {
      if (!files.ContainsKey(id.ItemSource))
      {
        return string.Empty;
      }
      return files[id.ItemSource]?.FilePrefix;
    }

    public string GetProduct(IItemId id)
    {
      if (!files.ContainsKey(id.ItemSource))
      {
        return string.Empty;
      }
      return files[id.ItemSource]?.Product;
    }

    public Setting GetSetting(IItemId id)
    {
      if (!files.ContainsKey(id.ItemSource))
      {
        return null;
      }
      return files[id.ItemSource]?.GetSetting(id);
    }

    /// <summary>
    /// Builds a setting that exists in no file, giving it the prefix of the file its id points to.
    /// </summary>
    public Setting GetEmptySetting(IItemId id, string fullDisplayName)
    {
      var prefix = GetFilePrefix(id);
      var setting = new Setting(id, prefix, fullDisplayName, false);
      // The first group is greedy, so the split happens at the last "->". "Prot -> Stage -> I>"
      // gives base "Prot -> Stage" and display "I>". Without an arrow, both names keep the values
      // the constructor gave them.
      var match = Regex.Match(fullDisplayName, @"(.*)->(.*)");
      if (match.Success)
      {
        setting.BaseDisplayName = match.Groups[1].Value.Trim();
        setting.DisplayName = match.Groups[2].Value.Trim();
      }
      return setting;
    }

    public IOperand GetSettingOperand(IItemId id)
    {
      if (!files.ContainsKey(id.ItemSource))
      {
        return null;
      }
      return files[id.ItemSource]?.GetSettingOperand(id);
    }

    public Matrix GetMatrix(IItemId id)
    {
      if (!files.ContainsKey(id.ItemSource))
      {
        return null;
      }
      return files[id.ItemSource]?.GetMatrix(id);
    }

    private SettingTemplate GetSettingTemplate(IDevice device)
    {
      SettingTemplate template = null;

      // Every candidate file is checked against the same fixed SettingNames.xsd schema under the
      // application data directory.
      var schemaFilePath = Path.Combine(converterSettings.ApplicationDataDir, @"Schemas\SettingNames.xsd");
      // Files are visited in file-system order, and the first one that loads and accepts the
      // device wins. A missing language folder yields no template.
      var settingNamesDir = Path.Combine(converterSettings.ApplicationDataDir, "SettingNames", converterSettings.Language);
      if (!Directory.Exists(settingNamesDir))
      {
        return null;
      }
      foreach (var filePath in Directory.GetFiles(settingNamesDir, "*", SearchOption.TopDirectoryOnly))
      {
        var st = new SettingTemplate(filePath, schemaFilePath);
        if (st.LoadConfiguration() && st.IsDeviceCompatible(device))
        {
          template = st;
          break;
        }
      }
      
      return (template);
    }

    /// <summary>
    /// Uses the configured language for the lookup.
    /// </summary>
    public ITranslationDictionary GetTranslationDictionary(IDevice device)
    {
      return GetTranslationDictionary(device, converterSettings.Language);
    }

    private ITranslationDictionary GetTranslationDictionary(IDevice device, string language)
    {
       // The cache key is language plus firmware version, not family. Devices with equal firmware
       // strings share one dictionary per language.
       ITranslationDictionary dictionary = translationDictionaries.FirstOrDefault(x => string.Compare(x.Language, language) == 0 && string.Compare(x.Device.FirmwareVersion, device.FirmwareVersion) == 0);
       if (dictionary == null)
       {
        var version = GetDictionaryVersion(device);
        switch (version)
        {
          // Version1 layers files in one object. The "en-REF" reference file is loaded first with
          // the flag true, then the language file with false. If no language file exists, the
          // reference path is used again for the second load.
          case TranslationDictionaryVersion.Version1:
            string referenceDictionaryFilePath = FindDictionaryFile(device, "en-REF");
            if (referenceDictionaryFilePath != null)
            {
              dictionary = dictionary ?? new VampsetDictionaryV1(device, language);
              if (dictionary.Load(referenceDictionaryFilePath, true))
              {
                Loggers.Info(string.Format(Globals.ErrorMessageFormatProvider, Resources.TranslationDictionary, device, language, referenceDictionaryFilePath));
              }
            }
            string dictionaryFilePath = FindDictionaryFile(device, language) ?? referenceDictionaryFilePath;
            if (dictionaryFilePath != null)
            {
              dictionary = dictionary ?? new VampsetDictionaryV1(device, language);
              if (dictionary.Load(dictionaryFilePath, false))
              {
                Loggers.Info(string.Format(Globals.ErrorMessageFormatProvider, Resources.TranslationDictionary, device, language, dictionaryFilePath));
              }
            }
            break;
          // Version2 loads a single language file with the flag true, with no reference layer.
          case TranslationDictionaryVersion.Version2:
            var filePath = FindDictionaryFile(device, language);
            if (filePath != null)
            {
              dictionary = new VampsetDictionaryV2(device, language);
              if (dictionary.Load(filePath, true))
              {
                Loggers.Info(string.Format(Globals.ErrorMessageFormatProvider, Resources.TranslationDictionary, device, language, filePath));
              }
            }
            break;
        }
        // If there is no supported version or no file, an empty dictionary is used. It is cached
        // too, so the warning appears only once per language and firmware pair.
        if (dictionary == null)
        {
          dictionary = new VampsetEmptyDictionary(device, language);
          Loggers.Warn(string.Format(Globals.ErrorMessageFormatProvider, Resources.TranslationDictionaryIsNotAvailable, device, language));
        }
        translationDictionaries.Add(dictionary);
      }

      return dictionary;
    }

    /// <summary>
    /// For P5, the result depends on Device.IsP5Wave4. P3 always gets Version2, and any other
    /// family gets None, which ends in an empty dictionary.
    /// </summary>
    private TranslationDictionaryVersion GetDictionaryVersion(IDevice device)
    {
      switch (device.Family)
      {
        case "P5":
          return Device.IsP5Wave4(device) ? TranslationDictionaryVersion.Version2 : TranslationDictionaryVersion.Version1;
        case "P3":
          return TranslationDictionaryVersion.Version2;
      }

      return TranslationDictionaryVersion.None;
    }

    /// <summary>
    /// Returns null unless VelraBex is installed and a folder for the device family exists.
    /// </summary>
    private string FindDictionaryDirectory(IDevice device)
    {
      if (!VelraBexInstalled)
      {
        return null;
      }

      var directory = Path.Combine(converterSettings.VelraBexDeviceLabelsDir, device.Family);
      if (!Directory.Exists(directory))
      {
        return null;
      }

      // Firmware subfolders are tried in the order of device.FirmwareVersions, and the first that
      // exists wins. For family P5 with versions ["10.2", "10"], P5\10.2 is chosen if present,
      // otherwise P5\10.
      foreach (var firmwareVersion in device.FirmwareVersions)
      {
        var dir = Path.Combine(directory, firmwareVersion);
        if (Directory.Exists(dir))
        {
          return dir;
        }
      }

      // With no matching firmware folder, the family folder itself is searched.
      return directory;
    }

    private string FindDictionaryFile(IDevice device, string language)
    {
      string filePath = null;

      var dictionaryDirectory = FindDictionaryDirectory(device);
      if (dictionaryDirectory != null)
      {
        var files = Directory.GetFiles(dictionaryDirectory, "*.xml");

        // Takes the first *.xml, in the order returned, whose name without extension ends with the
        // language, ignoring case. For example, "Labels_de.xml" matches "de".
        filePath = files.FirstOrDefault(x => Path.GetFileNameWithoutExtension(x).EndsWith(language, StringComparison.OrdinalIgnoreCase));

        // Only P5 falls back to a file ending in "en" when the requested language is missing.
        if (filePath == null && device.Family == "P5")
        {
          filePath = files.FirstOrDefault(x => Path.GetFileNameWithoutExtension(x).EndsWith("en", StringComparison.OrdinalIgnoreCase));
        }
      }

      return filePath;
    }

    private SettingFileFormat GetFileFormat(string filePath)
    {
      var errors = new ErrorCollection();
      // Probes run in a fixed order: S20, S40, P20Xml, P3Vampset, P5Vampset. The first match wins.
      // A probe runs only while no errors have been recorded, so an error from an earlier probe
      // stops the chain and gives Unknown.
      var format =
        errors.Errors.Count == 0 && S20File.IsValid(filePath, errors) ? SettingFileFormat.S20 :
        errors.Errors.Count == 0 && S40File.IsValid(filePath, errors) ? SettingFileFormat.S40 :
        errors.Errors.Count == 0 && P20XmlFile.IsValid(filePath, errors) ? SettingFileFormat.P20Xml :
        errors.Errors.Count == 0 && P3VampsetFile.IsValid(filePath, errors) ? SettingFileFormat.P3Vampset :
        errors.Errors.Count == 0 && P5VampsetFile.IsValid(filePath, errors) ? SettingFileFormat.P5Vampset :
        SettingFileFormat.Unknown;

      AddErrors(errors);

      // "Unsupported format" is added only when no probe reported an error, so a file is not
      // blamed twice.
      if (format == SettingFileFormat.Unknown && errors.Errors.Count == 0)
      {
        AddError(Resources.FileHasUnsupportedFileFormat, filePath);
      }

      return format;
    }

    private SettingFile CreateFile(string filePath, SettingFileType fileType)
    {
      switch (GetFileFormat(filePath))
      {
        // S20, S40 and P20Xml files are accepted only as Input. In any other role, null is
        // returned without adding an error.
        case SettingFileFormat.P20Xml:
          if (fileType != SettingFileType.Input)
          {
            return null;
          }
          return new P20XmlFile(filePath);
        case SettingFileFormat.S20:
          if (fileType != SettingFileType.Input)
          {
            return null;
          }
          return new S20File(filePath);
        case SettingFileFormat.S40:
          if (fileType != SettingFileType.Input)
          {
            return null;
          }
          return new S40File(filePath);
        // Vampset formats are accepted only as Default or Output, and they receive the role and
        // this manager.
        case SettingFileFormat.P3Vampset:
          if (fileType != SettingFileType.Default && fileType != SettingFileType.Output)
          {
            return null;
          }
          return new P3VampsetFile(filePath, fileType, this);
        case SettingFileFormat.P5Vampset:
          if (fileType != SettingFileType.Default && fileType != SettingFileType.Output)
          {
            return null;
          }
          return new P5VampsetFile(filePath, fileType, this);
      }
      return null;
    }

    /// <summary>
    /// Loads the units.
    /// </summary>
    private bool LoadUnits()
    {
      // Called both from the constructor and at the start of every LoadFile. UnitParser's errors
      // are copied into this manager's errors.
      var success = UnitParser.Initialize(converterSettings);
      AddErrors(UnitParser.Errors);
      return success;
    }

    /// <summary>
    /// Loads the translation exclusions.
    /// </summary>
    private bool LoadTranslationExclusions()
    {
      // Translator's initialisation errors are copied into this manager's errors, and it returns
      // whether initialisation succeeded.
      var success = Translator.Initialize(converterSettings);
      AddErrors(Translator.Errors);
      return success;
    }

    private bool LoadConversionTemplateVersions()
    {
      // ConversionTemplateVersions' initialisation errors are copied into this manager's errors,
      // and it returns whether initialisation succeeded.
      var success = ConversionTemplateVersions.Initialize(converterSettings);
      AddErrors(ConversionTemplateVersions.Errors);
      return success;
    }
  }
}
