using System.Collections.ObjectModel;
using System.Windows.Input;
using Lorvenia.MVVM.Base;
using Lorvenia.MVVM.Commands;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.SettingConverter.Interface.Errors;

namespace Lorvenia.MVVM.ViewModels.Base
{
    /// <summary>
    /// A long task shown in the progress window: its title, whether it works (endless or not),
    /// its errors, and the file it made, shown in the file browser once the task is done.
    /// </summary>
    public abstract class ProgressViewModelBase : WindowBehaviour
    {
        private readonly ISystemService _systemService;
        protected readonly ILoggingService _loggingService;
        private string _title;
        private bool _endless;
        private bool _working;
        private string _filePathToShow;
        private ObservableCollection<IError> _errors;

        protected ProgressViewModelBase(ISystemService systemService, ILoggingService loggingService)
        {
            _systemService = systemService;
            _loggingService = loggingService;
            ShowInFolderCommand = new DelegateCommand(() => _systemService.OpenAndShowInFolder(FilePathToShow));
        }

        public string Title
        {
            get => _title;
            set
            {
                _title = value;
                OnPropertyChanged(nameof(Title));
            }
        }

        public bool Endless
        {
            get => _endless;
            set
            {
                _endless = value;
                OnPropertyChanged(nameof(Endless));
            }
        }

        public bool Working
        {
            get => _working;
            set
            {
                _working = value;
                OnPropertyChanged(nameof(Working));
                OnPropertyChanged(nameof(Idle));
                OnPropertyChanged(nameof(ShowInFolderEnabled));
            }
        }

        public bool Idle => !Working;

        public ObservableCollection<IError> Errors
        {
            get => _errors;
            set
            {
                _errors = value;
                OnPropertyChanged(nameof(Errors));
            }
        }

        public string FilePathToShow
        {
            get => _filePathToShow;
            set
            {
                _filePathToShow = value;
                OnPropertyChanged(nameof(FilePathToShow));
                OnPropertyChanged(nameof(ShowInFolderTooltip));
            }
        }

        public virtual bool ShowInFolderEnabled => Idle && !string.IsNullOrEmpty(FilePathToShow);

        public string ShowInFolderTooltip => FilePathToShow;

        public ICommand ShowInFolderCommand { get; }

        public ICommand AdditionalActionCommand { get; protected set; }

        public string AdditionalActionLabel { get; protected set; }

        public virtual string AdditionalActionTooltip => string.Empty;
    }
}
