/*
 * Coordinates one mapping workspace. Child view models for settings, matrices, variables and input
 * management receive the shared converter, setting files and conversion template through this
 * class's setters, and report edits back through a shared modification callback. Input accepted in
 * the input panel arrives in InputChanged, which sets the files, converter and template in that
 * order and rebuilds the matrix filter lists. Saving zips a project XML to the chosen path, plus a
 * conversion template XML when a template exists. Validation and export build a template from the
 * mapper and the children's rule sets, check it on a background task and report to a modal
 * progress dialog.
 */
using AutoMapper;
using Lorvenia.Data;
using Lorvenia.Data.DeviceModels;
using Lorvenia.Data.Extensions;
using Lorvenia.Data.Models;
using Lorvenia.MVVM.Commands;
using Lorvenia.MVVM.Interface.Enums;
using Lorvenia.MVVM.Interface.FilesData;
using Lorvenia.MVVM.Interface.Models;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.Interface.Views;
using Lorvenia.MVVM.Messages;
using Lorvenia.MVVM.Models;
using Lorvenia.SettingConverter;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.Rules;
using Lorvenia.SettingConverter.SettingFiles;
using Lorvenia.SettingConverter.SettingFiles.Matrices;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;

namespace Lorvenia.MVVM.ViewModels
{
    /// <summary>
    /// Workspace view model for the mapping editor. Its modified state is the OR of four child view
    /// models. Closing asks whether to save while that state is set. Disposal unregisters the
    /// message handlers and removes the temporary directory.
    /// </summary>
    public class GeneralMappingViewModel : SelectableViewModel, IGeneralMappingViewModel
    {
        /// <summary>
        /// Supplies the localized labels used in HeaderLimited and in the message box titles and
        /// contents.
        /// </summary>
        public IResourceService ResourceService { get; set; }

        #region private variables

        private readonly IXmlService _xmlService;
        private readonly IExporterProgressViewModel _exporterProgressViewModel;
        private readonly IValidationProgressViewModel _validationProgressViewModel;
        private readonly IMessengerService _messengerService;
        private readonly ISettingsService _settingsService;
        private readonly ILoggingService _loggingService;
        private readonly IMessageBoxService _messageBoxService;
        private readonly IWindowService _windowService;
        private readonly IZipService _zipService;
        private readonly IProjectPathsService _projectPathsService;
        private readonly IMapper _mapper;
        /// <summary>
        /// The input setting file taken from the input panel. ValidateAction, the export handler
        /// and SaveProject read its Device, so InputChanged must have run before any of them.
        /// </summary>
        private SettingFile _settingFile;
        /// <summary>
        /// The default P5 setting file. It is read the same way as _settingFile and is also the
        /// first source of matrices in UpdateFilter.
        /// </summary>
        private SettingFile _defaultP5File;
        private ISettingsMappingViewModel _settingsMappingViewModel;
        private IMatrixMappingViewModel _matrixMappingViewModel;
        private IInputManagementViewModel _inputManagementViewModel;
        /// <summary>
        /// Backing field of Template. It is the same object the child view models receive, so rule
        /// edits made there live on it.
        /// </summary>
        private ConversionTemplate _template;
        /// <summary>
        /// The converter shared with the children. The background tasks use it to validate the
        /// saved temporary template file and read its Errors when that check fails.
        /// </summary>
        private Converter _converter;
        private ObservableCollection<string> _inputs;
        private ObservableCollection<string> _outputs;
        /// <summary>
        /// Entry name used for the project XML inside the workspace zip. It is read once from
        /// settings in the constructor.
        /// </summary>
        private readonly string _projectZipName;
        /// <summary>
        /// Entry name used for the conversion template XML inside the workspace zip.
        /// </summary>
        private readonly string _ctZipName;

        #endregion private variables

        #region commands

        public ICommand OkProceedCommand { get; set; }
        public ICommand SaveConversionTemplateCommand { get; set; }
        public ICommand SaveDialogCommand { get; set; }
        public ICommand MatricesChangeCommand { get; set; }
        public ICommand SingleMatrixCommand { get; set; }
        public ICommand ClearCommand { get; set; }
        public ICommand ApplyFilterCommand { get; set; }
        public ICommand SingleConnectionTypeCommand { get; set; }
        public ICommand ConnectionTypesChangedCommand { get; set; }
        public ICommand ApplySettingFilterCommand { get; set; }
        public ICommand ClearSettingCommand { get; set; }
        public ICommand SaveAsProjectCommand { get; set; }
        public ICommand SaveProjectCommand { get; set; }
        public ICommand EditInputCommand { get; set; }
        public ICommand ValidateCommand { get; set; }

        #endregion commands

        /// <summary>
        /// Directory removed recursively in Dispose. Its parent is removed too if it is left empty
        /// afterwards.
        /// </summary>
        public string TemporaryDirectory { get; set; }
        /// <summary>
        /// XML snapshot of the project, taken each time input is accepted in InputChanged.
        /// EditInputCommandAction restores it when the panel's project has drifted from it.
        /// </summary>
        public string BackupProject { get; set; }
        public IInputManagementViewModel InputManagementViewModel
        {
            get
            {
                return _inputManagementViewModel;
            }
            // Each assignment hooks the panel's input-changed callback and its close and cancel
            // commands to this workspace. The constructor therefore gets these wired by assigning
            // through this setter.
            set
            {
                _inputManagementViewModel = value;

                _inputManagementViewModel.InputChanged = InputChanged;
                _inputManagementViewModel.CloseMappingCommand = new DelegateCommand(OnRequestClose);
                _inputManagementViewModel.CancelCommand = new DelegateCommand(CancelMappingAction);

                OnPropertyChanged(nameof(InputManagementViewModel));
            }
        }

        /// <summary>
        /// The order of assignments matters. The three mapping children and the input panel are set
        /// before anything that reads IsModified or HeaderLimited, because both dereference these
        /// children without null checks.
        /// </summary>
        public GeneralMappingViewModel(IFileExtensions fileExtensions, IXmlService xmlService,
            IInputManagementViewModel inputManagementViewModel, ISettingsMappingViewModel settingsMappingViewModel, IMatrixMappingViewModel matrixMappingViewModel,
            IVariablesMappingViewModel variablesMappingViewModel, IExporterProgressViewModel exporterProgressViewModel,
            IValidationProgressViewModel validationProgressViewModel, IMessengerService messengerService, ISettingsService settingsService,
            ILoggingService loggingService, IResourceService resourceService, IMessageBoxService messageBoxService,
            IWindowService windowService, IZipService zipService, IProjectPathsService projectPathsService, IMapper mapper)
        {
            SettingsMappingViewModel = settingsMappingViewModel;
            MatrixMappingViewModel = matrixMappingViewModel;
            VariablesMappingViewModel = variablesMappingViewModel;
            InputManagementViewModel = inputManagementViewModel;

            // One callback is shared by the settings, matrix and variables children, so an edit in
            // any of them goes through ModificationChanged. The input panel is not given this
            // callback here.
            MatrixMappingViewModel.ModificationChanged = VariablesMappingViewModel.ModificationChanged = SettingsMappingViewModel.ModificationChanged = ModificationChanged;

            _xmlService = xmlService;

            _exporterProgressViewModel = exporterProgressViewModel;
            _validationProgressViewModel = validationProgressViewModel;
            _messengerService = messengerService;
            _settingsService = settingsService;
            _loggingService = loggingService;
            ResourceService = resourceService;
            _messageBoxService = messageBoxService;
            _windowService = windowService;
            _zipService = zipService;
            _projectPathsService = projectPathsService;
            _mapper = mapper;

            OkProceedCommand = new DelegateCommand(ProceedMappingHandler);
            SaveConversionTemplateCommand = new DelegateCommand<Window>(ExportConversionTemplateCommandHandler);
            MatricesChangeCommand = new DelegateCommand(MatricesChangeCommandAction);

            SingleMatrixCommand = new DelegateCommand<CheckableModel>(SingleMatrixCommandAction);
            SingleConnectionTypeCommand = new DelegateCommand<CheckableModel>(SingleConnectionTypeCommandAction);
            ConnectionTypesChangedCommand = new DelegateCommand(ConnectionTypesChangedCommandAction);
            EditInputCommand = new DelegateCommand(EditInputCommandAction);

            ValidateCommand = new DelegateCommand<Window>(ValidateAction);

            #region filter

            ClearCommand = new DelegateCommand(ClearFilterCommandAction);
            ApplyFilterCommand = new DelegateCommand(ApplyFilterCommandAction);

            ClearSettingCommand = new DelegateCommand(ClearSettingFilterCommandAction);
            ApplySettingFilterCommand = new DelegateCommand(ApplySettingFilterCommandAction);

            #endregion filter

            #region project

            // Both commands wrap SaveProject with the same workspace file filter. GeneralSave and
            // SaveAsActiveProject both go through SaveProjectCommand.
            SaveProjectCommand = new SaveCommand(SaveProject, fileExtensions.MappingWorkspaceExtensionsFilter);
            SaveAsProjectCommand = new SaveCommand(SaveProject, fileExtensions.MappingWorkspaceExtensionsFilter);

            #endregion project

            // Lists only the connection types whose enum description is not blank, each unchecked.
            // The description becomes the Name, and those names are what ApplyFilterCommandAction
            // places in MatricesFilterModel.ConnectionTypes.
            List<CheckableModel> connectionTypelist = Enum.GetValues(typeof(MatrixConnectionType)).Cast<MatrixConnectionType>()
                .Where(x => !string.IsNullOrWhiteSpace(x.GetDescription()))
                .Select(x => new CheckableModel
                {
                    IsChecked = false,
                    Name = x.GetDescription()
                }).ToList();

            ConnectionTypes = new ObservableCollection<CheckableModel>(connectionTypelist);

            // Registers with this instance as the recipient, matching the four Unregister calls in
            // Dispose.
            if (_messengerService != null)
            {
                _messengerService.Register<CloseActiveProjectMessage>(this, CloseActiveProject);
                _messengerService.Register<SaveActiveProjectMessage>(this, SaveActiveProject);
                _messengerService.Register<SaveAsActiveProjectMessage>(this, SaveAsActiveProject);
                _messengerService.Register<SaveYourselfMessage>(this, SaveYourselfHandler);
            }

            // The as cast leaves these names null when the setting does not hold a string.
            _projectZipName = _settingsService.Get("ProjectZipName") as string;
            _ctZipName = _settingsService.Get("CTZipName") as string;
        }

        #region ValidateAction

        /// <summary>
        /// Assembles a template from the current mapping with fresh header info and the loaded
        /// files' devices. It validates the template on a background task while the validation
        /// progress dialog is shown modally. Nothing is written to a lasting file.
        /// </summary>
        private void ValidateAction(Window owner)
        {
            List<IDevice> inputDevices = new List<IDevice>();
            List<IDevice> p5Devices = new List<IDevice>();
            // Without a template, both device lists stay empty.
            if (_template != null)
            {
                inputDevices = _template.Info.InputDevices.Devices;
                p5Devices = _template.Info.OutputDevices.Devices;
            }

            DeviceModelsParameter deviceModelsParameter = new DeviceModelsParameter
            {
                FileInputDevices = new List<IDevice> { _settingFile.Device },
                FileP5Devices = new List<IDevice> { _defaultP5File.Device },
                ConversionTemplateInputDevices = inputDevices,
                ConversionTemplateP5Devices = p5Devices
            };

            // Mapping creates a separate ConversionTemplate, so the header, device and rule-set
            // changes below do not touch the Template the children are editing. A null result from
            // the mapper falls back to an empty template.
            var ct = _mapper.Map<ConversionTemplate>(Template);

            if(ct is null)
            {
                ct = new ConversionTemplate();
            }

            // Version is fixed, the date is today's local date as year-month-day, and the
            // description is blanked.
            ct.Info.Version = "1.0";
            ct.Info.Date = DateTime.Now.ToString("yyyy-MM-dd");
            ct.Info.Description = string.Empty;

            // Replaces the devices outright with the two loaded files' devices. SaveProject, by
            // contrast, adds them only when both lists are empty.
            ct.Info.InputDevices = new DeviceSet { Devices = new List<IDevice> { _settingFile.Device } };
            ct.Info.OutputDevices = new DeviceSet { Devices = new List<IDevice> { _defaultP5File.Device } };

            // The as casts yield null if a child returns any other collection type than these
            // lists.
            ct.SettingRuleSets = SettingsMappingViewModel.GetSettingRuleSets() as List<SettingRuleSet>;
            ct.MatrixRuleSets = MatrixMappingViewModel.GetMatrixRuleSets() as List<MatrixRuleSet>;

            // Clears the previous outcome before the dialog opens, then shows it as an endless,
            // working progress.
            _validationProgressViewModel.Errors = null;
            _validationProgressViewModel.ValidationSuccess = null;

            _validationProgressViewModel.Endless = true;
            _validationProgressViewModel.Working = true;

            // Runs off the UI thread while ShowDialog below blocks. The result properties of the
            // progress view model are therefore written from the worker thread.
            Task.Run(() =>
            {
                var conversionTemplate = ct;
                IErrorCollection validation = conversionTemplate.Validate();

                // Error-level findings from the in-memory validation skip the file-based check
                // entirely. Warnings alone let it continue.
                if (!validation.Errors.Any(x => x.Level == ErrorLevel.Error))
                {
                    // The template is written to a temporary file because the converter validates
                    // from a file path.
                    var filename = Path.GetTempFileName();
                    bool save = conversionTemplate.Save(filename);

                    List<IError> converterErrors = new List<SettingConverter.Interface.Errors.IError>();

                    if (save)
                    {
                        if (_converter.ValidateConversionTemplate(filename))
                        {
                            try
                            {
                                // On success, the merge below still runs, so any warnings gathered
                                // are listed next to the success flag.
                                _validationProgressViewModel.ValidationSuccess = true;
                            }
                            catch (Exception ex)
                            {
                                IError error = new Error(ErrorLevel.Error, ex.Message);
                                List<IError> errors = new List<IError>() { error };

                                _validationProgressViewModel.Errors = new ObservableCollection<IError>(errors);
                                _validationProgressViewModel.ValidationSuccess = false;

                                return;
                            }
                        }
                        else
                        {
                            // The converter's errors are collected only when its file check fails.
                            converterErrors = _converter.Errors.ToList();
                        }
                    }
                    else
                    {
                        _exporterProgressViewModel.ExportSuccess = false;
                    }
                    // The temporary file is deleted on every path through this branch except the
                    // early return in the catch above.
                    if (File.Exists(filename))
                    {
                        File.Delete(filename);
                    }

                    // The merged list holds the template's own errors first, then the validation
                    // findings, then the converter's. Success means no Error-level entry. For
                    // example, one validation warning and nothing else gives success true with one
                    // listed item.
                    var conversionTemplateErrors = conversionTemplate.Errors.ToList();
                    if (validation.Errors.Any())
                    {
                        conversionTemplateErrors.AddRange(validation.Errors);
                    }
                    if (converterErrors.Any())
                    {
                        conversionTemplateErrors.AddRange(converterErrors);
                    }

                    var items = new ObservableCollection<IError>(conversionTemplateErrors);
                    _validationProgressViewModel.Errors = items;
                    _validationProgressViewModel.ValidationSuccess = !items.Any(x => x.Level == ErrorLevel.Error);
                }
                else
                {
                    // When the in-memory validation already has errors, only its findings are
                    // reported.
                    ObservableCollection<IError> items = new ObservableCollection<IError>(validation.Errors);
                    _validationProgressViewModel.ValidationSuccess = false;
                    _validationProgressViewModel.Errors = items;
                }
            });

            // Blocks until the progress dialog closes. The background task keeps updating it in
            // the meantime.
            _windowService.Owner = owner;
            _windowService.ShowDialog<IProgressView>(_validationProgressViewModel);
        }

        #endregion ValidateAction

        /// <summary>
        /// Closes the input panel without applying anything, so the current mapping stays as it
        /// was.
        /// </summary>
        private void CancelMappingAction()
        {
            InputManagementViewModel.IsOpen = false;
        }

        /// <summary>
        /// Receives the flag from a child and, only if it differs from the aggregated state, pushes
        /// it to all four children. For example, if the settings child reports false while the
        /// matrix child is still modified, the aggregate is true, so all four flags are cleared.
        /// </summary>
        private void ModificationChanged(bool changed)
        {
            if (IsModified != changed)
            {
                IsModified = changed;
            }

            // The header is refreshed even when nothing was pushed, so the asterisk follows the
            // aggregate.
            OnPropertyChanged(nameof(HeaderLimited));
        }

        #region ModifyInput

        /// <summary>
        /// If the panel's project no longer matches the snapshot taken when input was last
        /// accepted, it is restored from that snapshot and re-initialized. The panel then opens in
        /// editing mode, which makes InputChanged ask before overwriting a modified mapping.
        /// </summary>
        private void EditInputCommandAction()
        {
            // The comparison is done on the serialized XML text rather than by object reference.
            if (!string.IsNullOrWhiteSpace(BackupProject) && !string.Equals(BackupProject, _xmlService.Serialize(InputManagementViewModel.Current)))
            {
                var project = _xmlService.Deserialize<ProjectModel>(BackupProject);
                InputManagementViewModel.Current = project;
                InputManagementViewModel.InitializeViewModel();
            }

            InputManagementViewModel.IsOpen = true;
            InputManagementViewModel.IsEditing = true;
        }

        #endregion ModifyInput

        /// <summary>
        /// Marks itself selected, then saves without the IsSelected check that the other save
        /// handlers apply.
        /// </summary>
        private void SaveYourselfHandler(SaveYourselfMessage obj)
        {
            IsSelected = true;
            GeneralSave();
        }

        #region IProjectViewModel

        /// <summary>
        /// The getter returns the panel's live project. The setter stores a copy made by an XML
        /// serialize and deserialize round trip, so later edits to the passed object do not reach
        /// the panel.
        /// </summary>
        public ProjectModel Current
        {
            get
            {
                return _inputManagementViewModel.Current;
            }
            set
            {
                var serialized = _xmlService.Serialize(value);
                _inputManagementViewModel.Current = _xmlService.Deserialize<ProjectModel>(serialized);
            }
        }

        /// <summary>
        /// Always goes through the save command, even when CurrentPath is already set, and only for
        /// the selected workspace.
        /// </summary>
        private void SaveAsActiveProject(SaveAsActiveProjectMessage obj)
        {
            if (IsSelected)
            {
                if (SaveProjectCommand.CanExecute(null))
                {
                    SaveProjectCommand.Execute(null);
                }
            }
        }

        /// <summary>
        /// Both conditions must hold, so only the selected workspace named in the message closes.
        /// </summary>
        private void CloseActiveProject(CloseActiveProjectMessage arg)
        {
            if (IsSelected && this == arg.Payload)
            {
                OnRequestClose();
            }
        }

        private void SaveActiveProject(SaveActiveProjectMessage arg)
        {
            if (IsSelected)
            {
                GeneralSave();
            }
        }

        /// <summary>
        /// Saves straight to CurrentPath once one exists. Before the first save it falls back to
        /// SaveProjectCommand.
        /// </summary>
        private void GeneralSave()
        {
            if (!string.IsNullOrWhiteSpace(CurrentPath))
            {
                SaveProject(CurrentPath);
            }
            else
            {
                if (SaveProjectCommand.CanExecute(null))
                {
                    SaveProjectCommand.Execute(null);
                }
            }
        }

        /// <summary>
        /// Writes the project XML to a temporary file and, when a template exists, a mapped copy of
        /// the template too. It zips them to filepath under the configured entry names, deletes the
        /// temporaries, records the file as a recent project and runs any pending continuation.
        /// </summary>
        public virtual void SaveProject(string filepath)
        {
            var tempFile = Path.GetTempFileName();
            // Only the extension of the generated temporary name is changed to .xml before the
            // project is written there.
            tempFile = Path.ChangeExtension(tempFile, ".xml");

            // The project name comes from the target file name without its folder or extension, so
            // a path ending in Line3.xyz gives Line3. It is stored on both the panel's project and
            // this view model.
            _inputManagementViewModel.Current.ProjectName = ProjectName = Path.GetFileNameWithoutExtension(filepath);

            ProjectModel toSave = _inputManagementViewModel.Current;

            // The unboxing cast requires the setting to hold a bool.
            bool pathsRelative = (bool)_settingsService.Get("WorkspaceRelativePaths");

            if (pathsRelative)
            {
                // Only the model returned by the paths service is written to the XML.
                toSave = _projectPathsService.ToRelativePaths(filepath, toSave);
            }

            _xmlService.Save(toSave, tempFile);

            // The zip always holds the project entry. The template entry is added only when
            // Template is not null.
            List<ZipServiceFilename> paths = new List<ZipServiceFilename>
            {
                new ZipServiceFilename { Path = tempFile, OptionalZipName = _projectZipName }
            };

            string ctFile = string.Empty;

            if (this.Template != null)
            {
                ctFile = Path.GetTempFileName();
                ctFile = Path.ChangeExtension(ctFile, ".xml");

                // The mapper produces a separate template, so adding devices and rule sets here
                // leaves the edited Template unchanged. A null result falls back to an empty
                // template.
                if (_mapper.Map<ConversionTemplate>(Template) is var ct)
                {
                    if (ct is null) 
                    {
                        ct = new ConversionTemplate();
                    }
                    
                    // The loaded files' devices are added only when both device lists are empty. A
                    // template that already names devices keeps them.
                    if (!ct.Info.InputDevices.Devices.Any() && !ct.Info.OutputDevices.Devices.Any())
                    {
                        ct.Info.InputDevices.Devices.Add(_settingFile.Device);
                        ct.Info.OutputDevices.Devices.Add(_defaultP5File.Device);
                    }

                    // The children's current rule sets overwrite whatever the mapper copied, so
                    // the saved template reflects unsaved edits in the rule views.
                    ct.SettingRuleSets = SettingsMappingViewModel.GetSettingRuleSets() as List<SettingRuleSet>;
                    ct.MatrixRuleSets = MatrixMappingViewModel.GetMatrixRuleSets() as List<MatrixRuleSet>;

                    ct.Save(ctFile);
                    paths.Add(new ZipServiceFilename() { Path = ctFile, OptionalZipName = _ctZipName });
                }
            }

            // The zip is written directly to the chosen path.
            _zipService.Compress(new ZipServiceParameter
            {
                Output = filepath,
                PathsInclude = paths
            });
            // The modified flags are cleared and CurrentPath is set only after compression
            // returns. From then on GeneralSave saves straight to this path.
            IsModified = false;
            CurrentPath = filepath;

            File.Delete(tempFile);

            if (!string.IsNullOrWhiteSpace(ctFile))
            {
                File.Delete(ctFile);
            }

            // The recent-projects entry carries the derived ProjectName, the target path and the
            // current local time.
            RecentProjectModel recent = new RecentProjectModel
            {
                LastOpen = DateTime.Now,
                Name = ProjectName,
                Path = filepath
            };

            _messengerService.Send(new SaveRecentProjectsMessage(recent));

            // Runs a follow-up set by OnRequestClose, such as closing after a confirmed save. It
            // runs only once every step above has completed.
            SuccessSaveNextAction?.Invoke();
            IsModified = false;
        }

        /// <summary>
        /// With unsaved changes it asks Yes, No or Cancel. Yes saves and then closes, No closes
        /// without saving, and Cancel leaves the workspace open.
        /// </summary>
        protected override void OnRequestClose()
        {
            if (IsModified)
            {
                IMessageBoxOptions options = _messageBoxService.GetDefaultOptions();
                options.ActionOption = ActionOption.YesNoCancel;
                options.ActionType = ActionType.Warning;
                options.Title = ResourceService.Get("LabelQuestion");
                options.Content = ResourceService.Get("LabelAskSaveChanges");

                ActionResult result = _messageBoxService.Show(options);

                if (result == ActionResult.Yes)
                {
                    // Close is chained to run at the end of SaveProject. SaveActiveProject saves
                    // only when this workspace is selected, so otherwise nothing is saved or
                    // closed.
                    SuccessSaveNextAction = new Action(Close);
                    SaveActiveProject(null);
                    // Cleared right after the save attempt, so a later ordinary save does not also
                    // close the workspace.
                    SuccessSaveNextAction = null;
                }
                else if (result == ActionResult.No)
                {
                    Close();
                }
            }
            else
            {
                Close();
            }
        }

        /// <summary>
        /// Disposes first, so the message handlers are gone before the base close request is
        /// raised.
        /// </summary>
        private void Close()
        {
            Dispose();
            base.OnRequestClose();
        }

        /// <summary>
        /// Unregisters all four message types, disposes the input panel and deletes
        /// TemporaryDirectory recursively.
        /// </summary>
        public override void Dispose()
        {
            _messengerService.Unregister<CloseActiveProjectMessage>(this);
            _messengerService.Unregister<SaveActiveProjectMessage>(this);
            _messengerService.Unregister<SaveAsActiveProjectMessage>(this);
            _messengerService.Unregister<SaveYourselfMessage>(this);
            _inputManagementViewModel?.Dispose();

            if (!string.IsNullOrWhiteSpace(TemporaryDirectory))
            {
                try
                {
                    DirectoryInfo dirInfo = new DirectoryInfo(TemporaryDirectory);
                    Directory.Delete(dirInfo.FullName, true);

                    // The parent folder is removed only when, after the deletion above, it holds
                    // no files and no subfolders.
                    if (dirInfo.Parent != null && !dirInfo.Parent.GetFiles().Any() && !dirInfo.Parent.GetDirectories().Any())
                    {
                        Directory.Delete(dirInfo.Parent.FullName, true);
                    }
                }
                catch (Exception e)
                {
                    // File system failures during cleanup are logged as warnings and not rethrown,
                    // so disposal still completes.
                    _loggingService.Warn(e);
                }
            }
        }

        #endregion IProjectViewModel

        /// <summary>
        /// Applies input accepted in the panel. When editing an already modified mapping it first
        /// asks, and a No keeps everything as it is.
        /// </summary>
        private void InputChanged()
        {
            if (IsModified && InputManagementViewModel.IsEditing)
            {
                var dialogOptions = _messageBoxService.GetDefaultOptions();

                dialogOptions.ActionOption = ActionOption.YesNo;
                dialogOptions.ActionType = ActionType.Question;
                dialogOptions.Title = ResourceService.Get("LabelWarning");
                dialogOptions.Content = ResourceService.Get("WarningOverrideMappingQuestionRUSure");

                var result = _messageBoxService.Show(dialogOptions);

                if (result == ActionResult.No)
                {
                    return;
                }
            }

            // Snapshot used by EditInputCommandAction to restore the accepted project.
            BackupProject = _xmlService.Serialize(InputManagementViewModel.Current);

            // SettingFile is set before DefaultP5File. UpdateFilter fills its lists only once both
            // are set, so a P5 file left over from earlier input is briefly combined with the new
            // setting file until the next line replaces it.
            SettingFile = InputManagementViewModel.SettingFile;
            DefaultP5File = InputManagementViewModel.DefaultP5File;

            // The converter must be set before the template, because both branches below take the
            // template from it.
            Converter = InputManagementViewModel.Converter;
            IsFileSigned = InputManagementViewModel.IsFileSigned;

            // In both branches Template becomes the converter's own template. Without a template
            // from the panel, that template is cleared first. Assigning Template also resets every
            // modified flag.
            if (InputManagementViewModel.ConversionTemplate != null)
            {
                Template = Converter.ConversionTemplate;
            }
            else
            {
                Converter.ConversionTemplate.Clear();
                Template = Converter.ConversionTemplate;
            }
            // Closing through IsInputOpen also sets the panel's own IsOpen.
            IsInputOpen = false;
        }

        private bool _loadingConversionTemplate;
        private bool _isFileSigned;
        private bool _mappingBlocked;
        private bool _mappingAvailable;
        private bool _isNew;
        private bool _isOpen;

        #region Properties

        /// <summary>
        /// Mirrors the value to the panel and also raises IsNew and HeaderLimited, which depend on
        /// the open state in the view.
        /// </summary>
        public bool IsInputOpen
        {
            get
            {
                return _isOpen;
            }
            set
            {
                _isOpen = value;
                OnPropertyChanged(nameof(IsInputOpen));
                OnPropertyChanged(nameof(IsNew));
                OnPropertyChanged(nameof(HeaderLimited));
                if (InputManagementViewModel != null)
                {
                    InputManagementViewModel.IsOpen = value;
                }
            }
        }

        /// <summary>
        /// Mirrors the value to the panel and refreshes the header, which prefers the "New" label
        /// while this is set.
        /// </summary>
        public bool IsNew
        {
            get
            {
                return _isNew;
            }
            set
            {
                _isNew = value;
                OnPropertyChanged(nameof(IsNew));
                OnPropertyChanged(nameof(HeaderLimited));

                if (InputManagementViewModel != null)
                {
                    InputManagementViewModel.IsNew = value;
                }
            }
        }

        /// <summary>
        /// Setting the name refreshes HeaderLimited, which shows the name when the workspace is not
        /// new.
        /// </summary>
        public override string ProjectName
        {
            get
            {
                return _name;
            }
            set
            {
                _name = value;
                OnPropertyChanged(nameof(HeaderLimited));
            }
        }

        /// <summary>
        /// Builds the tab header. A new workspace shows the New label, a space and the editor name.
        /// A named one shows, for example, Plant, a dash and the editor name. Otherwise only the
        /// editor name is shown. A trailing space and asterisk are appended while modified.
        /// </summary>
        public override string HeaderLimited
        {
            get
            {
                string isModifiedStatus = IsModified ? $" {'*'}" : string.Empty;

                string mappingEditorAppName = ResourceService.Get("MappingEditor");

                if (IsNew)
                {
                    return ResourceService.Get("New") + ' '.ToString() + mappingEditorAppName + isModifiedStatus;
                }
                else if (!string.IsNullOrWhiteSpace(ProjectName))
                {
                    return ProjectName + ' '.ToString() + '-'.ToString() + ' '.ToString() + mappingEditorAppName + isModifiedStatus;
                }
                else
                {
                    return mappingEditorAppName + isModifiedStatus;
                }
            }
        }

        #region settings

        /// <summary>
        /// Passes the three setting filter texts, null when cleared, to the settings child.
        /// </summary>
        private void ApplySettingFilterCommandAction()
        {
            SettingsFilterModel filter = new SettingsFilterModel();

            filter.Condition = SettingCondition;
            filter.ReportMessage = SettingReport;
            filter.Result = SettingResult;

            SettingsMappingViewModel.SetFilter(filter, false);
        }

        /// <summary>
        /// Clears the texts and passes a filter with no criteria set, so the settings child
        /// receives an empty filter.
        /// </summary>
        private void ClearSettingFilterCommandAction()
        {
            SettingCondition = null;
            SettingReport = null;
            SettingResult = null;

            SettingsFilterModel filter = new SettingsFilterModel();

            SettingsMappingViewModel.SetFilter(filter, false);
        }

        #endregion settings

        /// <summary>
        /// Comma-joined names of the checked connection types, rebuilt by
        /// ConnectionTypesChangedCommandAction.
        /// </summary>
        public string SelectedConnectionTypesText
        {
            get
            {
                return _selectedConnectionTypesText;
            }
            set
            {
                _selectedConnectionTypesText = value;
                OnPropertyChanged(nameof(SelectedConnectionTypesText));
            }
        }

        private CheckableModel _selectedConnectionType;
        private string _selectedConnectionTypesText;

        public CheckableModel SelectedConnectionType
        {
            get
            {
                return _selectedConnectionType;
            }
            set
            {
                _selectedConnectionType = value;
                OnPropertyChanged(nameof(SelectedConnectionType));
            }
        }

        private ObservableCollection<CheckableModel> _connectionTypes;

        public ObservableCollection<CheckableModel> ConnectionTypes
        {
            get
            {
                return _connectionTypes;
            }
            set
            {
                _connectionTypes = value;
                OnPropertyChanged(nameof(ConnectionTypes));
            }
        }
        /// <summary>
        /// Joins the checked names with a comma and no space, so checking A and B gives "A,B". With
        /// none checked the text is empty.
        /// </summary>
        private void ConnectionTypesChangedCommandAction()
        {
            if (ConnectionTypes.Any(x => x.IsChecked))
            {
                SelectedConnectionTypesText = string.Join(','.ToString(),
                    ConnectionTypes.Where(x => x.IsChecked).Select(x => x.Name).ToArray());
            }
            else
            {
                SelectedConnectionTypesText = string.Empty;
            }
        }

        private bool _connectionDropOpen;
        public bool ConnectionDropOpen
        {
            get
            {
                return _connectionDropOpen;
            }
            set
            {
                _connectionDropOpen = value;
                OnPropertyChanged(nameof(ConnectionDropOpen));
            }
        }

        /// <summary>
        /// Keeps the connection-type drop-down open while toggling one entry. Unlike
        /// SingleMatrixCommandAction, it does not rebuild the summary text.
        /// </summary>
        private void SingleConnectionTypeCommandAction(CheckableModel model)
        {
            ConnectionDropOpen = true;

            model.IsChecked = !model.IsChecked;

            // MatrixIndex always returns -1, so this notification pushes -1 back to any binding on
            // it.
            OnPropertyChanged("MatrixIndex");
        }

        /// <summary>
        /// Adds the matrix and connection-type name lists only when at least one entry is checked,
        /// otherwise it leaves those properties as the filter model's defaults. The text fields are
        /// copied as they are, null included.
        /// </summary>
        private void ApplyFilterCommandAction()
        {
            MatricesFilterModel filterModel = new MatricesFilterModel();

            if (Matrices.Any(x => x.IsChecked))
            {
                filterModel.Matrices = Matrices.Where(x => x.IsChecked).Select(x => x.Name).ToList();
            }

            if (ConnectionTypes.Any(x => x.IsChecked))
            {
                filterModel.ConnectionTypes = ConnectionTypes.Where(x => x.IsChecked).Select(x => x.Name).ToList();
            }

            filterModel.Input = Input;
            filterModel.Output = Output;
            filterModel.ReportMessage = ReportMessage;
            filterModel.Condition = Condition;

            MatrixMappingViewModel.SetFilter(filterModel, false);
        }

        /// <summary>
        /// Unchecks every matrix and connection type and clears the text fields. It refreshes both
        /// summary texts, then applies the resulting empty filter so the matrix child receives it
        /// at once.
        /// </summary>
        private void ClearFilterCommandAction()
        {
            foreach (CheckableModel matrix in Matrices)
            {
                matrix.IsChecked = false;
            }

            foreach (CheckableModel matrix in ConnectionTypes)
            {
                matrix.IsChecked = false;
            }

            Condition = null;
            Input = null;
            ReportMessage = null;
            Output = null;

            MatricesChangeCommandAction();
            ConnectionTypesChangedCommandAction();

            ApplyFilterCommandAction();
        }

        #region settings

        public string SettingCondition
        {
            get
            {
                return _settingCondition;
            }
            set
            {
                _settingCondition = value;
                OnPropertyChanged(nameof(SettingCondition));
            }
        }

        public string SettingResult
        {
            get
            {
                return _settingResult;
            }
            set
            {
                _settingResult = value;
                OnPropertyChanged(nameof(SettingResult));
            }
        }

        public string SettingReport
        {
            get
            {
                return _settingReport;
            }
            set
            {
                _settingReport = value;
                OnPropertyChanged(nameof(SettingReport));
            }
        }

        #endregion settings

        #region matrices

        public string Condition
        {
            get
            {
                return _condition;
            }
            set
            {
                _condition = value;
                OnPropertyChanged(nameof(Condition));
            }
        }

        public string Input
        {
            get
            {
                return _input;
            }
            set
            {
                _input = value;
                OnPropertyChanged(nameof(Input));
            }
        }

        public string Output
        {
            get
            {
                return _output;
            }
            set
            {
                _output = value;
                OnPropertyChanged(nameof(Output));
            }
        }

        public string ReportMessage
        {
            get
            {
                return _reportMessage;
            }
            set
            {
                _reportMessage = value;
                OnPropertyChanged(nameof(ReportMessage));
            }
        }

        /// <summary>
        /// Toggles one matrix, rebuilds the summary text and raises MatrixIndex.
        /// </summary>
        private void SingleMatrixCommandAction(CheckableModel item)
        {
            item.IsChecked = !item.IsChecked;

            MatricesChangeCommandAction();

            OnPropertyChanged("MatrixIndex");
        }

        /// <summary>
        /// Constant -1, with no setter and no backing field.
        /// </summary>
        public int MatrixIndex
        {
            get
            {
                return -1;
            }
        }

        private string _selectedMatricesText;

        public string SelectedMatricesText
        {
            get
            {
                return _selectedMatricesText;
            }
            set
            {
                _selectedMatricesText = value;
                OnPropertyChanged(nameof(SelectedMatricesText));
            }
        }

        /// <summary>
        /// Shows the All label when every matrix is checked, nothing when none is, and otherwise
        /// the comma-joined names. An empty Matrices list satisfies the first test, so the text
        /// becomes the All label.
        /// </summary>
        private void MatricesChangeCommandAction()
        {
            if (Matrices.All(x => x.IsChecked))
            {
                SelectedMatricesText = ResourceService.Get("All");
            }
            else if (Matrices.All(x => !x.IsChecked))
            {
                SelectedMatricesText = string.Empty;
            }
            else
            {
                SelectedMatricesText = string.Join(','.ToString(),
                    Matrices.Where(x => x.IsChecked).Select(x => x.Name));
            }
        }

        private ObservableCollection<CheckableModel> _matrices = new ObservableCollection<CheckableModel>();

        public ObservableCollection<CheckableModel> Matrices
        {
            get
            {
                return _matrices;
            }
            set
            {
                _matrices = value;
                OnPropertyChanged(nameof(Matrices));
            }
        }

        public ObservableCollection<string> Inputs
        {
            get
            {
                return _inputs;
            }
            set
            {
                _inputs = value;
                OnPropertyChanged(nameof(Inputs));
            }
        }

        public ObservableCollection<string> Outputs
        {
            get
            {
                return _outputs;
            }
            set
            {
                _outputs = value;
                OnPropertyChanged(nameof(Outputs));
            }
        }

        #endregion matrices

        #region template

        /// <summary>
        /// Builds a mapped copy of the current template with the children's rule sets and lets the
        /// user confirm details in a dialog. If not canceled, it validates the result on a
        /// background task and moves it to the chosen path while the export progress dialog is
        /// shown.
        /// </summary>
        private void ExportConversionTemplateCommandHandler(Window owner)
        {
            // The template's devices and the loaded files' devices are both handed to the details
            // dialog through the parameter below.
            List<IDevice> inputDevices = new List<IDevice>();
            List<IDevice> p5Devices = new List<IDevice>();
            if (_template != null)
            {
                inputDevices = _template.Info.InputDevices.Devices;
                p5Devices = _template.Info.OutputDevices.Devices;
            }

            DeviceModelsParameter deviceModelsParameter = new DeviceModelsParameter
            {
                FileInputDevices = new List<IDevice>
                    {
                        _settingFile.Device
                    },
                FileP5Devices = new List<IDevice>
                    {
                        _defaultP5File.Device
                    },
                ConversionTemplateInputDevices = inputDevices,
                ConversionTemplateP5Devices = p5Devices
            };


            // Mapped copy, so the dialog works on a separate template. A null result falls back to
            // an empty template.
            var ct = _mapper.Map<ConversionTemplate>(Template);

            if(ct is null)
            {
                ct = new ConversionTemplate();
            }

            ct.SettingRuleSets = SettingsMappingViewModel.GetSettingRuleSets() as List<SettingRuleSet>;
            ct.MatrixRuleSets = MatrixMappingViewModel.GetMatrixRuleSets() as List<MatrixRuleSet>;

            // Clears the previous outcome and marks the progress as endless and working before the
            // details dialog opens.
            _exporterProgressViewModel.Errors = null;
            _exporterProgressViewModel.ExportSuccess = null;

            _exporterProgressViewModel.Endless = true;
            _exporterProgressViewModel.Working = true;

            // The dialog's returned Template is what gets validated and exported, along with the
            // FilePath chosen there.
            IConversionDetailsModelView toExport = _windowService.ShowDialog<IConversionDetailsView, IConversionDetailsModelView>(deviceModelsParameter, ct);

            if (!toExport.Canceled)
            {
                Task.Run(() =>
                {
                    var conversionTemplate = toExport.Template;
                    IErrorCollection validation = conversionTemplate.Validate();

                    // Error-level validation findings skip writing and the converter check.
                    if (!validation.Errors.Any(x => x.Level == ErrorLevel.Error))
                    {
                        var filename = Path.GetTempFileName();
                        bool save = conversionTemplate.Save(filename);

                        List<IError> converterErrors = new List<SettingConverter.Interface.Errors.IError>();

                        if (save)
                        {
                            if (_converter.ValidateConversionTemplate(filename))
                            {
                                try
                                {
                                    // An existing file at the target path is replaced.
                                    if (File.Exists(toExport.FilePath))
                                    {
                                        File.Delete(toExport.FilePath);
                                    }

                                    // The validated temporary file itself is moved into place, so
                                    // the exported file is the one the converter checked.
                                    File.Move(filename, toExport.FilePath);
                                    _exporterProgressViewModel.FilePathToShow = toExport.FilePath;
                                    _exporterProgressViewModel.ExportSuccess = true;
                                }
                                catch (Exception ex)
                                {
                                    // An I/O failure is reported as a single error and the method
                                    // returns early, so the merged list below is not built.
                                    IError error = new Error(ErrorLevel.Error, ex.Message);
                                    List<IError> errors = new List<IError>() { error };

                                    _exporterProgressViewModel.Errors = new ObservableCollection<IError>(errors);
                                    _exporterProgressViewModel.ExportSuccess = false;

                                    return;
                                }
                            }
                            else
                            {
                                converterErrors = _converter.Errors.ToList();
                            }
                        }
                        else
                        {
                            // A failed save marks the export as failed, but the template's own
                            // errors and the validation findings are still merged below.
                            _exporterProgressViewModel.ExportSuccess = false;
                        }

                        // Same merge as in ValidateAction: template errors, then validation
                        // findings, then converter errors. Success means no Error-level entry.
                        var conversionTemplateErrors = conversionTemplate.Errors.ToList();

                        if (validation.Errors.Any())
                        {
                            conversionTemplateErrors.AddRange(validation.Errors);
                        }
                        if (converterErrors.Any())
                        {
                            conversionTemplateErrors.AddRange(converterErrors);
                        }

                        var items = new ObservableCollection<IError>(conversionTemplateErrors);
                        _exporterProgressViewModel.Errors = items;
                        _exporterProgressViewModel.ExportSuccess = !items.Any(x => x.Level == ErrorLevel.Error);
                    }
                    else
                    {
                        ObservableCollection<IError> items = new ObservableCollection<IError>(validation.Errors);
                        _exporterProgressViewModel.ExportSuccess = false;
                        _exporterProgressViewModel.Errors = items;
                    }
                });

                _windowService.Owner = owner;
                _windowService.ShowDialog<IProgressView>(_exporterProgressViewModel);
            }
        }

        /// <summary>
        /// Proceeding only clears the signed flag.
        /// </summary>
        private void ProceedMappingHandler()
        {
            IsFileSigned = false;
        }

        public Converter Converter
        {
            get
            {
                return _converter;
            }
            // Pushes the converter to the settings, matrix and variables children so that all
            // three share the one instance.
            set
            {
                _converter = value;

                SettingsMappingViewModel.Converter = value;
                MatrixMappingViewModel.Converter = value;
                VariablesMappingViewModel.Converter = value;

                OnPropertyChanged(nameof(Converter));
            }
        }

        public bool LoadingConversionTemplate
        {
            get
            {
                return _loadingConversionTemplate;
            }
            // LoadingConversionTemplate, MappingBlocked and MappingAvailable act as one exclusive
            // state. Setting any of them true clears the other two. Setting one false changes
            // nothing else, and since the cascade runs only on true, it cannot loop.
            set
            {
                _loadingConversionTemplate = value;
                OnPropertyChanged(nameof(LoadingConversionTemplate));

                if (value)
                {
                    MappingBlocked = false;
                    MappingAvailable = false;
                }
            }
        }

        public bool IsFileSigned
        {
            get
            {
                return _isFileSigned;
            }
            set
            {
                _isFileSigned = value;
                OnPropertyChanged(nameof(IsFileSigned));
            }
        }

        public bool MappingBlocked
        {
            get
            {
                return _mappingBlocked;
            }
            set
            {
                _mappingBlocked = value;
                OnPropertyChanged(nameof(MappingBlocked));

                if (value)
                {
                    LoadingConversionTemplate = false;
                    MappingAvailable = false;
                }
            }
        }

        public bool MappingAvailable
        {
            get
            {
                return _mappingAvailable;
            }
            set
            {
                _mappingAvailable = value;
                OnPropertyChanged(nameof(MappingAvailable));

                if (value)
                {
                    LoadingConversionTemplate = false;
                    MappingBlocked = false;
                }
            }
        }

        public bool IsModified
        {
            get
            {
                // True when any of the four children reports modified.
                return SettingsMappingViewModel.IsModified ||
                    MatrixMappingViewModel.IsModified ||
                    _inputManagementViewModel.IsModified ||
                    VariablesMappingViewModel.IsModified;
            }
            // Writes only to children whose flag differs, then raises change notifications for
            // IsModified and the header.
            set
            {
                if (SettingsMappingViewModel.IsModified != value)
                {
                    SettingsMappingViewModel.IsModified = value;
                }

                if (MatrixMappingViewModel.IsModified != value)
                {
                    MatrixMappingViewModel.IsModified = value;
                }

                if (_inputManagementViewModel.IsModified != value)
                {
                    _inputManagementViewModel.IsModified = value;
                }

                if (VariablesMappingViewModel.IsModified != value)
                {
                    VariablesMappingViewModel.IsModified = value;
                }

                OnPropertyChanged(nameof(IsModified));
                OnPropertyChanged(nameof(HeaderLimited));
            }
        }

        public SettingFile SettingFile
        {
            get
            {
                return _settingFile;
            }
            // Passes the file to the settings and matrix children. For a non-null file, one mapped
            // group collection is shared by both children, the matrices are copied into a list and
            // the filter lists are rebuilt. A null file clears the children's reference but leaves
            // the filter lists unchanged.
            set
            {
                _settingFile = value;

                SettingsMappingViewModel.SettingFile = value;
                MatrixMappingViewModel.SettingFile = value;

                if (value != null)
                {
                    var groups = _mapper.Map<ObservableCollection<GenericGroup>>(value.Root.Groups);

                    SettingsMappingViewModel.SourceGroups = groups;
                    MatrixMappingViewModel.SourceGroups = groups;

                    MatrixMappingViewModel.SourceMatrices = value.Matrices.ToList();

                    UpdateFilter();
                }
            }
        }

        public SettingFile DefaultP5File
        {
            get
            {
                return _defaultP5File;
            }
            // Mirrors the SettingFile setter for the P5 side, feeding P5File, P5Tabs and
            // P5Matrices.
            set
            {
                _defaultP5File = value;

                SettingsMappingViewModel.P5File = value;
                MatrixMappingViewModel.P5File = value;

                if (value != null)
                {
                    var tabs = _mapper.Map<ObservableCollection<GenericGroup>>(value.Root.Groups);

                    SettingsMappingViewModel.P5Tabs = tabs;
                    MatrixMappingViewModel.P5Tabs = tabs;

                    MatrixMappingViewModel.P5Matrices = value.Matrices.ToList();

                    UpdateFilter();
                }
            }
        }

        /// <summary>
        /// Rebuilds the matrix choices and the input and output lists from both files, P5 matrices
        /// first. Duplicate names are kept, and every entry starts unchecked. If either file is
        /// missing, all three lists are replaced with empty ones.
        /// </summary>
        private void UpdateFilter()
        {
            List<CheckableModel> models = new List<CheckableModel>();

            List<string> inputs = new List<string>();
            List<string> outputs = new List<string>();

            if (SettingFile != null && DefaultP5File != null)
            {
                foreach (var matrix in DefaultP5File.Matrices)
                {
                    models.Add(new CheckableModel
                    {
                        IsChecked = false,
                        Name = matrix.FullDisplayName
                    });

                    inputs.AddRange(matrix.GetInputs());
                    outputs.AddRange(matrix.GetOutputs());
                }

                foreach (var matrix in SettingFile.Matrices)
                {
                    models.Add(new CheckableModel
                    {
                        IsChecked = false,
                        Name = matrix.FullDisplayName
                    });

                    inputs.AddRange(matrix.GetInputs());
                    outputs.AddRange(matrix.GetOutputs());
                }
            }

            Matrices = new ObservableCollection<CheckableModel>(models);
            Inputs = new ObservableCollection<string>(inputs);
            Outputs = new ObservableCollection<string>(outputs);
        }

        #endregion

        public ConversionTemplate Template
        {
            get
            {
                return _template;
            }
            // Refreshes the template's variables, hands the same instance to the three mapping
            // children and then clears every modified flag. Assigning a template therefore marks
            // the whole workspace as unmodified.
            set
            {
                _template = value;

                _template?.RefreshVariables();

                SettingsMappingViewModel.Template = _template;
                MatrixMappingViewModel.Template = _template;
                VariablesMappingViewModel.Template = _template;

                IsModified = false;
            }
        }

        #endregion template

        #region mappings

        private string _condition;
        private string _input;
        private string _output;
        private string _reportMessage;
        private string _settingCondition;
        private string _settingResult;
        private string _settingReport;
        private string _name;

        #region ISettingsMappingViewModel

        public ISettingsMappingViewModel SettingsMappingViewModel
        {
            get
            {
                return _settingsMappingViewModel;
            }
            set
            {
                _settingsMappingViewModel = value;
                OnPropertyChanged(nameof(SettingsMappingViewModel));
            }
        }

        #endregion ISettingsMappingViewModel

        #region IMatrixMappingViewModel

        public IMatrixMappingViewModel MatrixMappingViewModel
        {
            get
            {
                return _matrixMappingViewModel;
            }
            set
            {
                _matrixMappingViewModel = value;
                OnPropertyChanged(nameof(MatrixMappingViewModel));
            }
        }

        #endregion IMatrixMappingViewModel

        #region IVariablesMappingViewModel

        private IVariablesMappingViewModel _variablesMappingViewModel;

        public IVariablesMappingViewModel VariablesMappingViewModel
        {
            get
            {
                return _variablesMappingViewModel;
            }
            set
            {
                _variablesMappingViewModel = value;
                OnPropertyChanged(nameof(VariablesMappingViewModel));
            }
        }

        #endregion IVariablesMappingViewModel

        #endregion mappings

        /// <summary>
        /// Continuation invoked at the end of a successful SaveProject. OnRequestClose sets it to
        /// Close around its save and resets it to null right after.
        /// </summary>
        public Action SuccessSaveNextAction;
    }
}
