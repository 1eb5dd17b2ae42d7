/*
 * A progress view model for validation, with a localized title. ValidationSuccess is null while
 * validation runs. Setting it to true or false also stops the progress display. Show-in-folder is
 * always disabled here.
 */
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.ViewModels.Base;

namespace Lorvenia.MVVM.ViewModels
{
    public class ValidationProgressViewModel : ProgressViewModelBase, IValidationProgressViewModel
    {
        #region Fields

        private bool? _exportSuccess;

        #endregion Fields

        #region Constructors

        public ValidationProgressViewModel(ISystemService systemService, ILoggingService loggingService, IResourceService resourceService)
            : base(systemService, loggingService)
        {
            Title = resourceService.Get("LabelValidation");
        }

        #endregion Constructors

        #region Properties

        public bool? ValidationSuccess
        {
            get
            {
                return _exportSuccess;
            }
            set
            {
                _exportSuccess = value;
                OnPropertyChanged(nameof(ValidationSuccess));
                OnPropertyChanged(nameof(ShowInFolderEnabled));
                OnPropertyChanged(nameof(ShowInFolderTooltip));
                // Any value, success or failure, ends the run: Endless and Working are cleared.
                // Setting it back to null leaves them unchanged.
                if (value.HasValue)
                {
                    Endless = false;
                    Working = false;
                }
            }
        }

        public override bool ShowInFolderEnabled
        {
            get
            {
                return false;
            }
        }

        #endregion Properties
    }
}
