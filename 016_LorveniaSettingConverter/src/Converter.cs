/*
 * Exposes a setting-file conversion engine: callers load an input file, a default file and a
 * conversion template, then run a conversion that writes an output file and a report. Each public
 * operation follows the same pattern: clear errors, validate the configured paths, hand the work
 * to the shared SettingFileManager or ReportManager, and gather their errors into this object. A
 * single static lock serialises these operations across every Converter instance. Progress is
 * reported through the OperationProgress base, with each step confined to a sub-range of 0 to 100
 * by SetRange.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading.Tasks;

using NLogManager = NLog.LogManager;

using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.Interface.Progress;
using Lorvenia.SettingConverter.Progress;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Reports;
using Lorvenia.SettingConverter.Rules;
using Lorvenia.SettingConverter.SettingFiles;
using Lorvenia.SettingConverter.Tools;

namespace Lorvenia.SettingConverter
{
    /// <summary>
    /// Inherits error collection and progress events from OperationProgress, so every public
    /// method's errors stay readable on this instance after it returns, until the next operation
    /// clears them.
    /// </summary>
    public class Converter : OperationProgress, IConverter
    {
        #region Converter members

        /// <summary>
        /// Static, so it serialises operations across all Converter instances in the process, not
        /// just calls on one object. The async wrappers run on pool threads but still queue behind
        /// this lock.
        /// </summary>
        private static readonly object SynchronizationObject = new object();

        public IConverterSettings Settings { get; }

        /// <summary>
        /// Holds the loaded input, default and output files and the conversion template; every
        /// load, validate and save step goes through this single instance.
        /// </summary>
        public SettingFileManager FileManager { get; }

        /// <summary>
        /// Reads through to FileManager each time, so it reflects whichever template the manager
        /// last loaded.
        /// </summary>
        public ConversionTemplate ConversionTemplate => FileManager.ConversionTemplate;

        /// <summary>
        /// Both report paths come from the per-instance reportManager declared at the end of the
        /// class.
        /// </summary>
        public string StandardReportFilePath => reportManager.StandardReportFilePath;

        public string DiagnosticReportFilePath => reportManager.DiagnosticReportFilePath;

        #endregion

        #region Constructors

        /// <summary>
        /// Writes every setting to the log before anything else happens, then applies the logging
        /// switch and creates the file manager from the same settings object.
        /// </summary>
        public Converter(IConverterSettings settings)
        {
            Settings = settings;

            //
            //  Making a log of some settings
            //

            Loggers.Info("----");
            // The {0,-32} format left-aligns each setting name in a 32-character column so the
            // values line up in the log.
            Loggers.Info("Converter engine setting '{0,-32}' : '{1}'", "ApplicationProductVersion", Settings.ApplicationProductVersion);
            Loggers.Info("Converter engine setting '{0,-32}' : '{1}'", "ApplicationFileVersion", Settings.ApplicationFileVersion);
            Loggers.Info("Converter engine setting '{0,-32}' : '{1}'", "ApplicationDataDir", Settings.ApplicationDataDir);
            Loggers.Info("Converter engine setting '{0,-32}' : '{1}'", "ConversionTemplatesDir", Settings.ConversionTemplatesDir);
            Loggers.Info("Converter engine setting '{0,-32}' : '{1}'", "ConversionTemplateSchemasDir", Settings.ConversionTemplateSchemasDir);
            Loggers.Info("Converter engine setting '{0,-32}' : '{1}'", "ConversionTemplateSchemaFilePath", Settings.ConversionTemplateSchemaFilePath);
            Loggers.Info("Converter engine setting '{0,-32}' : '{1}'", "ConversionTemplateTransformationsDir", Settings.ConversionTemplateTransformationsDir);
            Loggers.Info("Converter engine setting '{0,-32}' : '{1}'", "ConversionTemplateTransformationsFilePath", Settings.ConversionTemplateTransformationsFilePath);
            Loggers.Info("Converter engine setting '{0,-32}' : '{1}'", "UnitTemplateFilePath", Settings.UnitTemplateFilePath);
            Loggers.Info("Converter engine setting '{0,-32}' : '{1}'", "UnitTemplateSchemaFilePath", Settings.UnitTemplateSchemaFilePath);
            Loggers.Info("Converter engine setting '{0,-32}' : '{1}'", "StandardReportTemplateFilePath", Settings.StandardReportTemplateFilePath);
            Loggers.Info("Converter engine setting '{0,-32}' : '{1}'", "DiagnosticReportTemplateFilePath", Settings.DiagnosticReportTemplateFilePath);
            Loggers.Info("Converter engine setting '{0,-32}' : '{1}'", "Language", Settings.Language);
            Loggers.Info("Converter engine setting '{0,-32}' : '{1}'", "VelraBexInstalled", Settings.VelraBexInstalled);
            // Optional settings may be null; they are logged as "N/A" so the line still shows a
            // value.
            Loggers.Info("Converter engine setting '{0,-32}' : '{1}'", "VelraBexProductVersion", Settings.VelraBexProductVersion ?? "N/A");
            Loggers.Info("Converter engine setting '{0,-32}' : '{1}'", "VelraBexFileVersion", Settings.VelraBexFileVersion ?? "N/A");
            Loggers.Info("Converter engine setting '{0,-32}' : '{1}'", "VelraBexDir", Settings.VelraBexDir ?? "N/A");
            Loggers.Info("Converter engine setting '{0,-32}' : '{1}'", "VelraBexDeviceLabelsDir", Settings.VelraBexDeviceLabelsDir ?? "N/A");
            Loggers.Info("Converter engine setting '{0,-32}' : '{1}'", "EnableLogging", Settings.EnableLogging);

            // This runs after the settings block above, so those lines are written even when
            // logging is turned off. DisableLogging acts on NLog's global LogManager, so it
            // affects every logger in the process, not only this converter.
            if (!Settings.EnableLogging)
            {
                NLogManager.DisableLogging();
            }

            FileManager = new SettingFileManager(settings);
        }

        /// <summary>
        /// Builds its settings with a parameterless ConverterSettings, whose values are then
        /// checked on each operation by CheckSettings.
        /// </summary>
        public Converter() : this(new ConverterSettings())
        {
        }

        #endregion

        #region Methods

        /// <summary>
        /// Only stores the value on the shared settings object and takes no lock.
        /// </summary>
        public void SetLanguage(string language)
        {
            Settings.Language = language;
        }

        /// <summary>
        /// The result of CheckSettings is only logged here; the template list is fetched and
        /// returned even when a configured path is missing, with the failures left in the error
        /// list. Unlike the load methods, it raises no operation started or completed events.
        /// </summary>
        public IEnumerable<IConversionTemplateInfo> GetConversionTemplateList()
        {
            Loggers.MethodStartedInfo(nameof(Converter), nameof(GetConversionTemplateList));

            var stopwatch = new Stopwatch();
            stopwatch.Start();

            // ClearErrors runs inside the lock so one caller's errors cannot be wiped by another
            // call running at the same time.
            lock (SynchronizationObject)
            {
                ClearErrors();

                var result = CheckSettings();
                SetRange(0, 100);

                // Subscribe and UnSubscribe bracket the file manager call so that this object
                // listens to it only while the call runs. AddErrors then adds the manager's errors
                // to this converter's own list.
                Subscribe(FileManager);
                var value = FileManager.GetConversionTemplateList();
                UnSubscribe(FileManager);

                AddErrors(FileManager);

                stopwatch.Stop();
                Loggers.MethodErrorsInfo(nameof(Converter), nameof(GetConversionTemplateList), this);
                Loggers.MethodCompletedInfo(nameof(Converter), nameof(GetConversionTemplateList), result);
                Loggers.MethodExecutionTimeDebug(nameof(Converter), nameof(GetConversionTemplateList), stopwatch.Elapsed);

                return value;
            }
        }

        /// <summary>
        /// Runs the synchronous LoadInputFile on the thread pool; blocking and error collection are
        /// the same as in the direct call.
        /// </summary>
        public Task<bool> LoadInputFileAsync(string filePath)
        {
            return Task.Run(() => LoadInputFile(filePath));
        }

        /// <summary>
        /// Returns false when a configured path or filePath is invalid, or when the file manager
        /// fails to load the file. The reasons are left in the error list.
        /// </summary>
        public bool LoadInputFile(string filePath)
        {
            Loggers.MethodStartedInfo(nameof(Converter), nameof(LoadInputFile));
            Loggers.MethodArgumentInfo(nameof(Converter), nameof(LoadInputFile), nameof(filePath), filePath);

            var stopwatch = new Stopwatch();
            stopwatch.Start();

            // The started event is raised before the lock is taken, so it can fire while another
            // operation still holds the lock. The completed event is raised inside the lock, on
            // both the success and the failure path.
            OnOperationStarted(new OperationStartedEventArgs(Resources.LoadingSettingFileStarted, filePath));

            lock (SynchronizationObject)
            {
                ClearErrors();

                var result = CheckSettings();
                // The compound &= on bool does not short-circuit, so the file path is checked, and
                // its error recorded, even when the settings check has already failed.
                result &= CheckFilePath(filePath, true);

                if (result)
                {
                    // Gives the whole load the full 0 to 100 progress window because it is the
                    // only step.
                    SetRange(0, 100);

                    Subscribe(FileManager);
                    result = FileManager.LoadInputFile(filePath);
                    UnSubscribe(FileManager);

                    AddErrors(FileManager);
                }

                OnOperationCompleted(new OperationCompletedEventArgs(Resources.LoadingSettingFileCompleted, filePath));

                stopwatch.Stop();
                Loggers.MethodErrorsInfo(nameof(Converter), nameof(LoadInputFile), this);
                Loggers.MethodCompletedInfo(nameof(Converter), nameof(LoadInputFile), result);
                Loggers.MethodExecutionTimeDebug(nameof(Converter), nameof(LoadInputFile), stopwatch.Elapsed);

                return result;
            }
        }

        public Task<bool> LoadDefaultFileAsync(string filePath)
        {
            return Task.Run(() => LoadDefaultFile(filePath));
        }

        /// <summary>
        /// Loads one file twice: first as the default file, then again as the output file. The
        /// default load fills progress 0 to 50 and the output load fills 50 to 100.
        /// </summary>
        public bool LoadDefaultFile(string filePath)
        {
            Loggers.MethodStartedInfo(nameof(Converter), nameof(LoadDefaultFile));
            Loggers.MethodArgumentInfo(nameof(Converter), nameof(LoadDefaultFile), nameof(filePath), filePath);

            var stopwatch = new Stopwatch();
            stopwatch.Start();

            OnOperationStarted(new OperationStartedEventArgs(Resources.LoadingSettingFileStarted, filePath));

            lock (SynchronizationObject)
            {
                ClearErrors();

                var result = CheckSettings();
                result &= CheckFilePath(filePath, true);

                if (result)
                {
                    SetRange(0, 50);

                    Subscribe(FileManager);
                    result = FileManager.LoadDefaultFile(filePath);
                    UnSubscribe(FileManager);

                    AddErrors(FileManager);
                }

                // The output load runs only if the settings, the path and the default load all
                // succeeded. A failure therefore stops progress at or below 50.
                if (result)
                {
                    SetRange(50, 100);

                    Subscribe(FileManager);
                    result = FileManager.LoadOutputFile(filePath);
                    UnSubscribe(FileManager);

                    AddErrors(FileManager);
                }

                OnOperationCompleted(new OperationCompletedEventArgs(Resources.LoadingSettingFileCompleted, filePath));

                stopwatch.Stop();
                Loggers.MethodErrorsInfo(nameof(Converter), nameof(LoadDefaultFile), this);
                Loggers.MethodCompletedInfo(nameof(Converter), nameof(LoadDefaultFile), result);
                Loggers.MethodExecutionTimeDebug(nameof(Converter), nameof(LoadDefaultFile), stopwatch.Elapsed);

                return result;
            }
        }

        /// <summary>
        /// Unlike the other public operations, this calls neither CheckSettings nor CheckFilePath.
        /// The file path is passed straight to the file manager, which decides what is invalid.
        /// </summary>
        public bool ValidateConversionTemplate(string filePath)
        {
            Loggers.MethodStartedInfo(nameof(Converter), nameof(ValidateConversionTemplate));
            Loggers.MethodArgumentInfo(nameof(Converter), nameof(ValidateConversionTemplate), nameof(filePath), filePath);

            var stopwatch = new Stopwatch();
            stopwatch.Start();

            OnOperationStarted(new OperationStartedEventArgs(Resources.ValidatingConversionTemplateStarted, filePath));

            lock (SynchronizationObject)
            {
                ClearErrors();

                SetRange(0, 100);

                Subscribe(FileManager);
                var result = FileManager.ValidateConversionTemplate(filePath);
                UnSubscribe(FileManager);

                AddErrors(FileManager);

                OnOperationCompleted(new OperationCompletedEventArgs(Resources.ValidatingConversionTemplateCompleted, filePath));

                stopwatch.Stop();
                Loggers.MethodErrorsInfo(nameof(Converter), nameof(ValidateConversionTemplate), this);
                Loggers.MethodCompletedInfo(nameof(Converter), nameof(ValidateConversionTemplate), result);
                Loggers.MethodExecutionTimeDebug(nameof(Converter), nameof(ValidateConversionTemplate), stopwatch.Elapsed);

                return result;
            }
        }

        /// <summary>
        /// Wraps the synchronous template load in Task.Run; the lock still serialises it with every
        /// other operation.
        /// </summary>
        public Task<bool> LoadConversionTemplateAsync(string filePath)
        {
            return Task.Run(() => LoadConversionTemplate(filePath));
        }

        /// <summary>
        /// Same pattern as LoadInputFile, but it loads the conversion template that
        /// ConversionTemplate later exposes to Convert and ReloadFiles.
        /// </summary>
        public bool LoadConversionTemplate(string filePath)
        {
            Loggers.MethodStartedInfo(nameof(Converter), nameof(LoadConversionTemplate));
            Loggers.MethodArgumentInfo(nameof(Converter), nameof(LoadConversionTemplate), nameof(filePath), filePath);

            var stopwatch = new Stopwatch();
            stopwatch.Start();

            OnOperationStarted(new OperationStartedEventArgs(Resources.LoadingConversionTemplateStarted, filePath));

            lock (SynchronizationObject)
            {
                ClearErrors();

                var result = CheckSettings();
                result &= CheckFilePath(filePath, true);

                if (result)
                {
                    SetRange(0, 100);

                    Subscribe(FileManager);
                    result = FileManager.LoadConversionTemplate(filePath);
                    UnSubscribe(FileManager);

                    AddErrors(FileManager);
                }

                OnOperationCompleted(new OperationCompletedEventArgs(Resources.LoadingConversionTemplateCompleted, filePath));

                stopwatch.Stop();
                Loggers.MethodErrorsInfo(nameof(Converter), nameof(LoadConversionTemplate), this);
                Loggers.MethodCompletedInfo(nameof(Converter), nameof(LoadConversionTemplate), result);
                Loggers.MethodExecutionTimeDebug(nameof(Converter), nameof(LoadConversionTemplate), stopwatch.Elapsed);

                return result;
            }
        }

        /// <summary>
        /// Runs the full pipeline in a fixed order: reload or verify the loaded files, evaluate the
        /// rule sets, save the output, then write the report. Each stage runs only if every earlier
        /// one succeeded. The progress windows are 0-50, 50-80, 80-90 and 90-100.
        /// </summary>
        public bool Convert(string outputFilePath, string reportFilePath)
        {
            Loggers.MethodStartedInfo(nameof(Converter), nameof(Convert));
            Loggers.MethodArgumentInfo(nameof(Converter), nameof(Convert), nameof(outputFilePath), outputFilePath);
            Loggers.MethodArgumentInfo(nameof(Converter), nameof(Convert), nameof(reportFilePath), reportFilePath);

            var stopwatch = new Stopwatch();
            stopwatch.Start();

            OnOperationStarted(new OperationStartedEventArgs(Resources.ConversionStarted));

            lock (SynchronizationObject)
            {
                ClearErrors();

                // Starts true so that both path checks below are always made and both of their
                // errors are recorded.
                var result = true;

                // mustExists is false for both target paths because the output file and the report
                // are created by this call.
                result &= CheckFilePath(outputFilePath, false);
                result &= CheckFilePath(reportFilePath, false);

                if (result)
                {
                    // Settings.Reload decides whether the files are read again from disk or the
                    // already loaded ones are used as they are; either way their presence and
                    // compatibility are checked.
                    result = ReloadFiles(Settings.Reload);
                }

                if (result)
                {
                    // Evaluates the rule sets against the loaded files; saving must come after
                    // this so the written output holds the converted values.
                    result = ConvertSettings();
                }

                if (result)
                {
                    result = SaveOutputFile(outputFilePath);
                }

                if (result)
                {
                    result = GenerateReport(reportFilePath);
                }

                // Raised even on failure, so listeners always see a completed event for each
                // started event.
                OnOperationCompleted(new OperationCompletedEventArgs(Resources.ConversionCompleted));

                stopwatch.Stop();
                Loggers.MethodErrorsInfo(nameof(Converter), nameof(Convert), this);
                Loggers.MethodCompletedInfo(nameof(Converter), nameof(Convert), result);
                Loggers.MethodExecutionTimeDebug(nameof(Converter), nameof(Convert), stopwatch.Elapsed);

                return result;
            }
        }

        /// <summary>
        /// Called only from Convert, inside its lock. It checks settings and prerequisites,
        /// optionally reloads all four files in order, then checks template compatibility. When
        /// reload is false, the 0 to 35 loading windows are skipped, and progress jumps when
        /// ConvertSettings sets its range.
        /// </summary>
        private bool ReloadFiles(bool reload)
        {
            Loggers.MethodStartedInfo(nameof(Converter), nameof(ReloadFiles));

            var stopwatch = new Stopwatch();
            stopwatch.Start();

            // Convert did not validate the settings before this point, so the configured
            // directories and template files are checked here.
            var result = CheckSettings();

            if (result)
            {
                result = PreReloadCheck(reload);
            }

            // Reload order is input file, default file, output file, then template. Each load runs
            // only if every earlier load succeeded.
            if (result && reload)
            {
                SetRange(0, 5);

                Subscribe(FileManager);
                result = FileManager.LoadInputFile(FileManager.InputFilePath);
                UnSubscribe(FileManager);

                AddErrors(FileManager);
            }

            if (result && reload)
            {
                SetRange(5, 20);

                Subscribe(FileManager);
                result = FileManager.LoadDefaultFile(FileManager.DefaultFilePath);
                UnSubscribe(FileManager);

                AddErrors(FileManager);
            }

            if (result && reload)
            {
                SetRange(20, 35);

                Subscribe(FileManager);
                // The output file is reloaded from DefaultFilePath, the same path LoadDefaultFile
                // uses for both of its loads.
                result = FileManager.LoadOutputFile(FileManager.DefaultFilePath);
                UnSubscribe(FileManager);

                AddErrors(FileManager);
            }

            if (result && reload)
            {
                SetRange(35, 50);

                Subscribe(FileManager);
                // Uses the template's own recorded path, so the template that was last loaded is
                // read again.
                result = FileManager.LoadConversionTemplate(ConversionTemplate.FilePath);
                UnSubscribe(FileManager);

                AddErrors(FileManager);
            }

            // Compatibility is checked only after all loads succeeded, because it reads the loaded
            // files' devices.
            if (result)
            {
                result = PostReloadCheck();
            }

            stopwatch.Stop();
            Loggers.MethodCompletedInfo(nameof(Converter), nameof(ReloadFiles), result);
            Loggers.MethodExecutionTimeDebug(nameof(Converter), nameof(ReloadFiles), stopwatch.Elapsed);

            return result;
        }

        /// <summary>
        /// PathHelper returns an error message, or null or empty when the path is acceptable. Any
        /// message is added to the error list and turned into false.
        /// </summary>
        private bool CheckFilePath(string filePath, bool mustExists)
        {
            var message = PathHelper.CheckFilePath(filePath, mustExists);
            var result = string.IsNullOrEmpty(message);

            if (!result)
            {
                AddError(message);
            }

            return result;
        }

        /// <summary>
        /// Works like CheckFilePath but for directories: a returned message becomes an error and
        /// false.
        /// </summary>
        private bool CheckDirectoryPath(string directoryPath, bool mustExists)
        {
            var message = PathHelper.CheckDirectoryPath(directoryPath, mustExists);
            var result = string.IsNullOrEmpty(message);

            if (!result)
            {
                AddError(message);
            }

            return result;
        }

        /// <summary>
        /// Each check result is combined with the non-short-circuit &amp; operator, so all ten
        /// paths are checked and every failure is reported in one pass rather than just the first
        /// one.
        /// </summary>
        private bool CheckSettings()
        {
            var result = true;

            return result
                   & CheckDirectoryPath(Settings.ApplicationDataDir, true)
                   & CheckDirectoryPath(Settings.ConversionTemplatesDir, true)
                   & CheckDirectoryPath(Settings.ConversionTemplateSchemasDir, true)
                   & CheckFilePath(Settings.ConversionTemplateSchemaFilePath, true)
                   & CheckDirectoryPath(Settings.ConversionTemplateTransformationsDir, true)
                   & CheckFilePath(Settings.ConversionTemplateTransformationsFilePath, true)
                   & CheckFilePath(Settings.UnitTemplateFilePath, true)
                   & CheckFilePath(Settings.UnitTemplateSchemaFilePath, true)
                   & CheckFilePath(Settings.StandardReportTemplateFilePath, true)
                   & CheckFilePath(Settings.DiagnosticReportTemplateFilePath, true);
        }

        /// <summary>
        /// With reload true it checks the paths the manager last recorded. Otherwise it checks the
        /// paths of the file objects actually loaded; the ?. yields null when no file object is
        /// present. A missing path adds a resource error. Each problem sets result to false without
        /// returning early, so every missing item is reported.
        /// </summary>
        private bool PreReloadCheck(bool reload)
        {
            var result = true;

            // Example: with reload false and no input loaded, InputFile is null. The path is then
            // null, so the "must be loaded" error is added and the method goes on to check the
            // other files.
            var inputFilePath = reload ? FileManager.InputFilePath : FileManager.InputFile?.FilePath;

            if (!string.IsNullOrEmpty(inputFilePath))
            {
                result &= CheckFilePath(inputFilePath, true);
            }
            else
            {
                AddError(Resources.AValidInputFileMustBeLoadedBeforeRunningTheSettingConversion);
                result = false;
            }

            var defaultFilePath = reload ? FileManager.DefaultFilePath : FileManager.DefaultFile?.FilePath;

            if (!string.IsNullOrEmpty(defaultFilePath))
            {
                result &= CheckFilePath(defaultFilePath, true);
            }
            else
            {
                AddError(Resources.AValidP3P5DefaultFileMustBeLoadedBeforeRunningTheSettingConversion);
                result = false;
            }

            var outputFilePath = reload ? FileManager.OutputFilePath : FileManager.OutputFile?.FilePath;

            if (!string.IsNullOrEmpty(outputFilePath))
            {
                result &= CheckFilePath(outputFilePath, true);
            }
            else
            {
                AddError(Resources.AValidP3P5DefaultFileMustBeLoadedBeforeRunningTheSettingConversion);
                result = false;
            }

            // The template path is taken from ConversionTemplate in both modes, because the
            // manager exposes no separate recorded template path.
            if (!string.IsNullOrEmpty(ConversionTemplate.FilePath))
            {
                result &= CheckFilePath(ConversionTemplate.FilePath, true);
            }
            else
            {
                AddError(Resources.AValidConversionTemplateFileMustBeLoadedBeforeRunningTheSettingConversion);
                result = false;
            }

            return result;
        }

        /// <summary>
        /// Runs only after PreReloadCheck and any reloads succeeded. InputFile and DefaultFile are
        /// then expected to be loaded, and their Device properties are read without null checks.
        /// All three checks run, so every incompatibility is reported together.
        /// </summary>
        private bool PostReloadCheck()
        {
            var result = true;

            if (FileManager.Variables == null)
            {
                AddError(Resources.ConversionTemplateDoesNotContainVariables);
                result = false;
            }

            // The template's input-device rule is matched against the input file, and its
            // output-device rule against the default file, not the output file.
            if (!ConversionTemplate.Info.IsInputDeviceCompatible(FileManager.InputFile.Device))
            {
                AddError(Resources.ConversionTemplateIsNotCompatibleWithTheInputSettingFile);
                result = false;
            }

            if (!ConversionTemplate.Info.IsOutputDeviceCompatible(FileManager.DefaultFile.Device))
            {
                AddError(Resources.ConversionTemplateIsNotCompatibleWithTheP3P5SettingFile);
                result = false;
            }

            return result;
        }

        /// <summary>
        /// Evaluates every setting rule set, then every matrix rule set, each within its own
        /// progress window of 50-65 and 65-80.
        /// </summary>
        private bool ConvertSettings()
        {
            Loggers.MethodStartedInfo(nameof(Converter), nameof(ConvertSettings));

            var stopwatch = new Stopwatch();
            stopwatch.Start();

            // Stays true: errors from rule-set evaluation are added to the error list but do not
            // change this result, so Convert still saves the output and writes the report.
            var result = true;

            OnOperationStageStarted(new OperationStartedEventArgs(Resources.ConversionStarted));

            SetRange(50, 65);
            // The step count equals the number of rule sets, and each PerformStep advances
            // progress by one set within the current window. Example: four setting rule sets split
            // 50 to 65 into four steps.
            SetStepCount(ConversionTemplate.SettingRuleSets.Count);
            foreach (var settingRuleSet in ConversionTemplate.SettingRuleSets)
            {
                settingRuleSet.Evaluate();
                AddErrors(settingRuleSet);
                PerformStep();
            }

            // Matrix rules are evaluated after setting rules, and always in the template's list
            // order.
            SetRange(65, 80);
            SetStepCount(ConversionTemplate.MatrixRuleSets.Count);
            foreach (var matrixRuleSet in ConversionTemplate.MatrixRuleSets)
            {
                matrixRuleSet.Evaluate();
                AddErrors(matrixRuleSet);
                PerformStep();
            }

            OnOperationStageCompleted(new OperationCompletedEventArgs(Resources.ConversionCompleted));

            stopwatch.Stop();
            Loggers.MethodCompletedInfo(nameof(Converter), nameof(ConvertSettings), result);
            Loggers.MethodExecutionTimeDebug(nameof(Converter), nameof(ConvertSettings), stopwatch.Elapsed);

            return result;
        }

        /// <summary>
        /// Writes the converted output through the file manager within the 80 to 90 progress
        /// window, gathering its errors the same way the load steps do.
        /// </summary>
        private bool SaveOutputFile(string filePath)
        {
            Loggers.MethodStartedInfo(nameof(Converter), nameof(SaveOutputFile));
            Loggers.MethodArgumentDebug(nameof(Converter), nameof(SaveOutputFile), nameof(filePath), filePath);

            var stopwatch = new Stopwatch();
            stopwatch.Start();

            SetRange(80, 90);

            Subscribe(FileManager);
            var result = FileManager.SaveOutputFile(filePath);
            UnSubscribe(FileManager);

            AddErrors(FileManager);

            stopwatch.Stop();
            Loggers.MethodCompletedInfo(nameof(Converter), nameof(SaveOutputFile), result);
            Loggers.MethodExecutionTimeDebug(nameof(Converter), nameof(SaveOutputFile), stopwatch.Elapsed);

            return result;
        }

        /// <summary>
        /// Fills the last progress window, 90 to 100, with report generation.
        /// </summary>
        private bool GenerateReport(string filePath)
        {
            Loggers.MethodStartedInfo(nameof(Converter), nameof(GenerateReport));
            Loggers.MethodArgumentDebug(nameof(Converter), nameof(GenerateReport), nameof(filePath), filePath);

            var stopwatch = new Stopwatch();
            stopwatch.Start();

            SetRange(90, 100);

            Subscribe(reportManager);
            // Passes this converter so the report can draw on its state, such as its collected
            // errors and loaded template.
            var result = reportManager.GenerateReport(filePath, this);
            UnSubscribe(reportManager);

            AddErrors(reportManager);

            stopwatch.Stop();
            Loggers.MethodCompletedInfo(nameof(Converter), nameof(GenerateReport), result);
            Loggers.MethodExecutionTimeDebug(nameof(Converter), nameof(GenerateReport), stopwatch.Elapsed);

            return result;
        }

        /// <summary>
        /// Created once per Converter and reused for every report; its file paths back
        /// StandardReportFilePath and DiagnosticReportFilePath.
        /// </summary>
        private readonly ReportManager reportManager = new ReportManager();

        #endregion
    }
}
