using AutoMapper;
using Lorvenia.Data.Enums;
using Lorvenia.Data.Logging;
using Lorvenia.Data.Models;
using Lorvenia.MVVM.Interface.FilesData;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.Services;
using Lorvenia.SettingConverter;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading.Tasks;

namespace Lorvenia.MVVM.ViewModels
{
    public class BasicProjectViewModel : ProjectViewModelBase
    {
        private bool _builtInTemplateNotFound;
        /// <summary>
        /// True only while the base InitializeViewModel runs, so that SetCompatibleTemplates keeps
        /// the loaded template instead of choosing one.
        /// </summary>
        private bool _initializing;

        #region Constructor

        public BasicProjectViewModel(
            Converter converter,
            IOStoreService ioStoreService,
            IFileExtensions fileExtensions,
            IWindowService windowService,
            IConversionProgressViewModel progressViewModel,
            IMessageBoxService messageBoxService,
            IMessengerService messengerService,
            IXmlService xmlService,
            IResourceService resourceService,
            ISettingsService settingsService,
            ILoggingService loggingService,
            IZipService zipService,
            IVerificationService verificationService,
            ISignViewModel signViewModel,
            IMapper mapper,
            IWatcherService watcherService,
            IProjectPathsService projectPathsService) : base(converter, ioStoreService, fileExtensions, windowService, progressViewModel, messageBoxService, messengerService, xmlService, resourceService, settingsService, loggingService, zipService, verificationService, signViewModel, watcherService, projectPathsService)
        {
            BuiltInTemplateNotFound = false;
        }

        #endregion Constructor

        #region Parameters

        public bool BuiltInTemplateNotFound
        {
            get // returns true if the compatible template wasn't found
            {
                return _builtInTemplateNotFound;
            }
            set
            {
                _builtInTemplateNotFound = value;
                OnPropertyChanged(nameof(BuiltInTemplateNotFound));
                // Also notifies the dependent ConversionTemplateStateDefaultState, whose value is
                // computed from this flag.
                OnPropertyChanged(nameof(ConversionTemplateStateDefaultState));
            }
        }

        public bool ConversionTemplateStateDefaultState
        {
            get
            {
                // True only when the template state is Default and no compatible built-in template
                // was found.
                return ConversionTemplateState == ConversionTemplateState.Undefined && BuiltInTemplateNotFound;
            }
        }

        public override ConversionTemplateState ConversionTemplateState
        {
            get => base.ConversionTemplateState;
            set
            {
                base.ConversionTemplateState = value;
                OnPropertyChanged(nameof(ConversionTemplateStateDefaultState));
            }
        }

        #endregion Parameters

        #region Event Handlers / Actions

        public override async Task InitializeViewModel()
        {
            _initializing = true;
            await base.InitializeViewModel();
            _initializing = false;
        }

        protected override void SetCompatibleTemplates()
        {
            // Templates can only be filtered once both devices are known. Until then the list and
            // selection stay unchanged.
            if (InputDevice == null || P5Device == null)
            {
                return;
            }

            TemplatesBusy = true;

            // Set to null first so the binding sees the list replaced, not just edited.
            ConversionTemplatesList = null;

            // select compatible templates
            var compatibleTemplates = IOStoreService.ConversionTemplatesPaths.Where(x => x.IsInputDeviceCompatible(InputDevice)).Where(x => x.IsOutputDeviceCompatible(P5Device)).Select(x => x.FilePath).ToList();

            ConversionTemplatesList = new ObservableCollection<string>(compatibleTemplates);

            OnPropertyChanged(nameof(ConversionTemplatesList));

            // during the initializing try to select a suitable template (if there is none, reset user choice)
            if (_initializing)
            {
                // if the template is not custom
                if (!Current.IsCustom)
                {
                    // if it is not in the compatible list add it anyways, it will still say its not compatible
                    if (ConversionTemplatesList.IndexOf(TemplateFilePath) < 0)
                    {
                        ConversionTemplatesList.Add(Current.TemplateFilePath);
                    }
                    OnPropertyChanged(nameof(TemplateFilePath));
                    BuiltInTemplateNotFound = false;
                }
                // indicate the built-in conversion template was not found
                else
                {
                    BuiltInTemplateNotFound = true;
                    OnPropertyChanged(nameof(CustomTemplateFilePath));
                }
            }
            // during the regular workings of the program there is only a change of the InputFile or the P5Device
            else
            {
                // this is not a custom template
                IsCustom = false;
                // if one of these values was changed, template filepath will be cleared
                if (NewInput || NewP5Default)
                {
                    // A change of device invalidates the previous choice. Clearing both flags
                    // ensures this reset happens once per change.
                    TemplateFilePath = string.Empty;
                    NewInput = NewP5Default = false;
                }
                // the current conversion template is included in the compatible templates, do nothing
                bool templateIsCompatible = ConversionTemplatesList.IndexOf(TemplateFilePath) >= 0;

                // compatible templates were found, select the first and do not indicate an error
                if (ConversionTemplatesList.Count >= 1 && !templateIsCompatible)
                {
                    BuiltInTemplateNotFound = false;
                    TemplateFilePath = ConversionTemplatesList.First();
                }
                // no compatible templates found, clear selection and indicate error
                else if (ConversionTemplatesList == null || !ConversionTemplatesList.Any())
                {
                    BuiltInTemplateNotFound = true;
                    LoggingService.Info(ResourceService.Get("LabelCompatibleConversionTemplateNotFoundManually"));
                    // select user template
                    IsCustom = true;
                }
            }
            TemplatesBusy = false;
            OnPropertyChanged(nameof(ConversionTemplatesList));
            OnPropertyChanged(nameof(TemplateFilePath));
        }

        #endregion Event Handlers / Actions
    }
}
