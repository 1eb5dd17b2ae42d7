using System;
using System.Collections.ObjectModel;
using AutoMapper;
using Lorvenia.Data.DeviceModels;
using Lorvenia.MVVM.Base;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.SettingConverter;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.Rules.Parser;
using Lorvenia.SettingConverter.SettingFiles;
using Unity;

namespace Lorvenia.MVVM.ViewModels.Base
{
    /// <summary>
    /// One mapping page of the template editor: the conversion template of the project, the input
    /// and P3/P5 files with their setting trees, and whether the page holds unsaved changes.
    /// </summary>
    public abstract class MappingViewModelBase : WindowBehaviour
    {
        /// <summary>
        /// The description given to a rule subset that has none: "Rule 1", "Rule 2", ...
        /// </summary>
        protected const string DefaultRulesubsetPattern = "Rule {0}";

        private ConversionTemplate _template;
        private bool _isModified;

        protected MappingViewModelBase(IMessageBoxService messageBoxService, ISettingsService settingsService, IWindowService windowService,
            IResourceService resourceService, ILoggingService loggingService, IUnityContainer unityContainer, IMapper mapper)
        {
            MessageBoxService = messageBoxService;
            SettingsService = settingsService;
            WindowService = windowService;
            ResourceService = resourceService;
            LoggingService = loggingService;
            UnityContainer = unityContainer;
            Mapper = mapper;
        }

        protected IMessageBoxService MessageBoxService { get; }
        protected ISettingsService SettingsService { get; }
        protected IWindowService WindowService { get; }
        protected IResourceService ResourceService { get; }
        protected ILoggingService LoggingService { get; }
        protected IUnityContainer UnityContainer { get; }
        protected IMapper Mapper { get; }

        public IConverter Converter { get; set; }

        public virtual ConversionTemplate Template
        {
            get => _template;
            set
            {
                _template = value;
                OnPropertyChanged(nameof(Template));
            }
        }

        public SettingFile SettingFile { get; set; }

        public SettingFile P5File { get; set; }

        public ObservableCollection<GenericGroup> SourceGroups { get; set; }

        public ObservableCollection<GenericGroup> P5Tabs { get; set; }

        /// <summary>
        /// Parses the expressions typed in the page against the files of the converter.
        /// </summary>
        public ExpressionParser ExpressionParser => new ExpressionParser((Converter as Converter)?.FileManager);

        public Action<bool> ModificationChanged { get; set; }

        public bool IsModified
        {
            get => _isModified;
            set
            {
                if (_isModified != value)
                {
                    _isModified = value;
                    OnPropertyChanged(nameof(IsModified));
                    ModificationChanged?.Invoke(value);
                }
            }
        }
    }
}
