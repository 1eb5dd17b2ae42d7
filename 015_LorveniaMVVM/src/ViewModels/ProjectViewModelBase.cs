using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Input;
using Lorvenia.Data.Enums;
using Lorvenia.Data.Models;
using Lorvenia.MVVM.Commands;
using Lorvenia.MVVM.Interface.FilesData;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.Interface.Views;
using Lorvenia.MVVM.Services;
using Lorvenia.SettingConverter;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.SettingFiles;

namespace Lorvenia.MVVM.ViewModels
{
    /// <summary>
    /// A conversion project: the input setting file, the P3/P5 default file and a conversion
    /// template compatible with both devices; Convert writes the output file and its .xlsx report
    /// through the engine, shown in the progress window.
    /// </summary>
    public abstract class ProjectViewModelBase : SelectableViewModel, IProjectViewModel<ProjectModel>
    {
        private ProjectModel _current = new ProjectModel();
        private ObservableCollection<string> _conversionTemplatesList;
        private bool _templatesBusy;
        private ConversionTemplateState _conversionTemplateState;
        private IDevice _inputDevice;
        private IDevice _p5Device;
        private bool _isFileSigned;
        private bool _isModified;

        protected ProjectViewModelBase(Converter converter, IOStoreService ioStoreService, IFileExtensions fileExtensions,
            IWindowService windowService, IConversionProgressViewModel progressViewModel, IMessageBoxService messageBoxService,
            IMessengerService messengerService, IXmlService xmlService, IResourceService resourceService,
            ISettingsService settingsService, ILoggingService loggingService, IZipService zipService,
            IVerificationService verificationService, ISignViewModel signViewModel, IWatcherService watcherService,
            IProjectPathsService projectPathsService)
        {
            Converter = converter;
            IOStoreService = ioStoreService;
            FileExtensions = fileExtensions;
            WindowService = windowService;
            ProgressViewModel = progressViewModel;
            MessageBoxService = messageBoxService;
            MessengerService = messengerService;
            XmlService = xmlService;
            ResourceService = resourceService;
            SettingsService = settingsService;
            LoggingService = loggingService;
            ZipService = zipService;
            VerificationService = verificationService;
            SignViewModel = signViewModel;
            WatcherService = watcherService;
            ProjectPathsService = projectPathsService;

            ConvertCommand = new DelegateCommand(Convert);
        }

        public Converter Converter { get; }
        protected IOStoreService IOStoreService { get; }
        protected IFileExtensions FileExtensions { get; }
        protected IWindowService WindowService { get; }
        protected IConversionProgressViewModel ProgressViewModel { get; }
        protected IMessageBoxService MessageBoxService { get; }
        protected IMessengerService MessengerService { get; }
        protected IXmlService XmlService { get; }
        protected IResourceService ResourceService { get; }
        protected ISettingsService SettingsService { get; }
        protected ILoggingService LoggingService { get; }
        protected IZipService ZipService { get; }
        protected IVerificationService VerificationService { get; }
        protected ISignViewModel SignViewModel { get; }
        protected IWatcherService WatcherService { get; }
        protected IProjectPathsService ProjectPathsService { get; }

        public ICommand ConvertCommand { get; }

        public ProjectModel Current
        {
            get => _current;
            set
            {
                _current = value;
                OnPropertyChanged(nameof(Current));
                OnPropertyChanged(nameof(TemplateFilePath));
                OnPropertyChanged(nameof(CustomTemplateFilePath));
                OnPropertyChanged(nameof(IsCustom));
                VerifyConvert();
            }
        }

        public IDevice InputDevice
        {
            get => _inputDevice;
            protected set
            {
                _inputDevice = value;
                OnPropertyChanged(nameof(InputDevice));
            }
        }

        public IDevice P5Device
        {
            get => _p5Device;
            protected set
            {
                _p5Device = value;
                OnPropertyChanged(nameof(P5Device));
            }
        }

        /// <summary>
        /// Set when a new input or default file is picked, so the template is chosen again.
        /// </summary>
        public bool NewInput { get; set; }

        public bool NewP5Default { get; set; }

        public bool TemplatesBusy
        {
            get => _templatesBusy;
            set
            {
                _templatesBusy = value;
                OnPropertyChanged(nameof(TemplatesBusy));
            }
        }

        public ObservableCollection<string> ConversionTemplatesList
        {
            get => _conversionTemplatesList;
            set
            {
                _conversionTemplatesList = value;
                OnPropertyChanged(nameof(ConversionTemplatesList));
            }
        }

        public bool IsCustom
        {
            get => Current.IsCustom;
            set
            {
                Current.IsCustom = value;
                OnPropertyChanged(nameof(IsCustom));
                VerifyConvert();
            }
        }

        public string TemplateFilePath
        {
            get => Current.TemplateFilePath;
            set
            {
                Current.TemplateFilePath = value;
                OnPropertyChanged(nameof(TemplateFilePath));
                VerifyConvert();
            }
        }

        public string CustomTemplateFilePath
        {
            get => Current.CustomTemplateFilePath;
            set
            {
                Current.CustomTemplateFilePath = value;
                OnPropertyChanged(nameof(CustomTemplateFilePath));
                VerifyConvert();
            }
        }

        /// <summary>
        /// The template the conversion runs with: the custom one or the one picked in the list.
        /// </summary>
        public string ConversionTemplate
        {
            get => IsCustom ? CustomTemplateFilePath : TemplateFilePath;
            set
            {
                if (IsCustom)
                {
                    CustomTemplateFilePath = value;
                }
                else
                {
                    TemplateFilePath = value;
                }
            }
        }

        /// <summary>
        /// The input setting file and the P3/P5 default file, as read by the engine.
        /// </summary>
        public SettingFile SettingFile { get; private set; }

        public SettingFile DefaultP5File { get; private set; }

        public bool IsModified
        {
            get => _isModified;
            set
            {
                _isModified = value;
                OnPropertyChanged(nameof(IsModified));
            }
        }

        public bool IsFileSigned
        {
            get => _isFileSigned;
            set
            {
                _isFileSigned = value;
                OnPropertyChanged(nameof(IsFileSigned));
            }
        }

        public virtual ConversionTemplateState ConversionTemplateState
        {
            get => _conversionTemplateState;
            set
            {
                _conversionTemplateState = value;
                OnPropertyChanged(nameof(ConversionTemplateState));
            }
        }

        public bool IsInputComplete => RequiredValuesNotEmpty() && ValidateLorveniaFlag();

        /// <summary>
        /// Reads the devices of the input and default files, then lists the compatible templates.
        /// </summary>
        public virtual async Task InitializeViewModel()
        {
            await Task.Run(() =>
            {
                if (File.Exists(Current.SettingFilePath) && Converter.LoadInputFile(Current.SettingFilePath))
                {
                    SettingFile = Converter.FileManager.InputFile;
                    InputDevice = SettingFile.Device;
                }
                if (File.Exists(Current.DefaultP5FilePath) && Converter.LoadDefaultFile(Current.DefaultP5FilePath))
                {
                    DefaultP5File = Converter.FileManager.DefaultFile;
                    P5Device = DefaultP5File.Device;
                }
            });
            SetCompatibleTemplates();
            VerifyConvert();
        }

        /// <summary>
        /// Lists the templates whose input and output devices fit the two files.
        /// </summary>
        protected virtual void SetCompatibleTemplates()
        {
            if (InputDevice == null || P5Device == null)
            {
                return;
            }
            ConversionTemplatesList = new ObservableCollection<string>(IOStoreService.ConversionTemplatesPaths
                .Where(x => x.IsInputDeviceCompatible(InputDevice) && x.IsOutputDeviceCompatible(P5Device))
                .Select(x => x.FilePath));
        }

        public virtual void VerifyConvert()
        {
            OnPropertyChanged(nameof(IsInputComplete));
        }

        protected virtual bool RequiredValuesNotEmpty()
        {
            return !string.IsNullOrWhiteSpace(Current.SettingFilePath)
                && !string.IsNullOrWhiteSpace(Current.DefaultP5FilePath)
                && !string.IsNullOrWhiteSpace(ConversionTemplate)
                && !string.IsNullOrWhiteSpace(Current.OutputFilePath);
        }

        /// <summary>
        /// Whether the template may be used: a signed one always, a custom one only once verified.
        /// </summary>
        protected virtual bool ValidateLorveniaFlag()
        {
            return !IsCustom || VerificationService.Verify(CustomTemplateFilePath) == VerificationResult.OK;
        }

        /// <summary>
        /// Converts the input file to the output file with the chosen template and writes the
        /// report beside the output, showing the progress window meanwhile.
        /// </summary>
        protected virtual void Convert()
        {
            if (!IsInputComplete)
            {
                return;
            }
            string reportFilePath = Path.ChangeExtension(Current.OutputFilePath, ".report.xlsx");
            ProgressViewModel.ConversionSuccess = null;
            ProgressViewModel.Working = true;
            ProgressViewModel.Endless = true;
            ProgressViewModel.FilePathToShow = Current.OutputFilePath;
            ProgressViewModel.ReportFilePath = reportFilePath;
            Task.Run(() => Converter.LoadInputFile(Current.SettingFilePath)
                    && Converter.LoadDefaultFile(Current.DefaultP5FilePath)
                    && Converter.LoadConversionTemplate(ConversionTemplate)
                    && Converter.Convert(Current.OutputFilePath, reportFilePath))
                .ContinueWith(x =>
                {
                    foreach (var error in Converter.Errors)
                    {
                        LoggingService.Error(error.Message);
                    }
                    ProgressViewModel.Working = false;
                    ProgressViewModel.Endless = false;
                    ProgressViewModel.ConversionSuccess = x.Result;
                });
            WindowService.ShowDialog<IProgressView>(ProgressViewModel);
        }
    }
}
