/*
 * Backs the input dialog for a project: it gathers setting-file and template choices, reports
 * whether the input is complete, and signals the caller when the user confirms. It reuses the
 * shared project view-model base and overrides its required-value and flag checks for this dialog.
 * The properties that affect completeness raise IsInputComplete change notifications themselves.
 * OkCommand is the confirm path: it drops template data that does not apply and then invokes
 * InputChanged so the owner can read the result.
 */
using System;
using Lorvenia.MVVM.Commands;
using Lorvenia.MVVM.Interface.FilesData;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.Services;
using Lorvenia.SettingConverter;
using Lorvenia.SettingConverter.Interface.Errors;

namespace Lorvenia.MVVM.ViewModels
{
    public sealed class InputManagementViewModel : ProjectViewModelBase, IInputManagementViewModel
    {
        private bool _isNew;
        private bool _fromExistingTemplate;
        private bool _isOpen;
        private bool _isEditing;

        public System.Windows.Input.ICommand OkCommand { get; set; }
        public System.Windows.Input.ICommand CancelCommand { get; set; }
        public System.Windows.Input.ICommand CloseMappingCommand { get; set; }
        public Action InputChanged { get; set; }

        /// <summary>
        /// Several base dependencies are passed as null, so base members that rely on those slots
        /// are not usable from this view model.
        /// </summary>
        public InputManagementViewModel(Lorvenia.SettingConverter.Converter converter, IOStoreService ioStoreService,
            IFileExtensions fileExtensions, IWindowService windowService, IMessageBoxService messageBoxService, IXmlService xmlService,
            IResourceService resourceService, ISettingsService settingsService, ILoggingService loggingService, IZipService zipService, IVerificationService verificationService, IWatcherService watcherService, IProjectPathsService projectPathsService)
            : base(converter, ioStoreService, fileExtensions, windowService, null, messageBoxService, null, xmlService,
                resourceService, settingsService, loggingService, zipService, verificationService, null, watcherService, projectPathsService)
        {
            OkCommand = new DelegateCommand(OkCommandAction);
            // Starts in the new-input state; the setter also raises the IsInputComplete
            // notification.
            IsNew = true;
        }

        public bool IsEditing
        {
            get => _isEditing;
            set
            {
                _isEditing = value;
                OnPropertyChanged(nameof(IsEditing));
            }
        }

        public bool IsOpen
        {
            get => _isOpen;
            set
            {
                _isOpen = value;
                OnPropertyChanged(nameof(IsOpen));

                // Closing the dialog drops the template list, so BuildInIndex cannot mark a
                // selection custom until a list is assigned again.
                if (value == false)
                {
                    ConversionTemplatesList = null;
                }
            }
        }

        public bool FromExistingTemplate
        {
            get => _fromExistingTemplate;
            set
            {
                _fromExistingTemplate = value;
                // Writes straight through to Current, so Current must already be set before this
                // property is assigned.
                Current.Existing = value;
                OnPropertyChanged(nameof(FromExistingTemplate));
                OnPropertyChanged(nameof(IsInputComplete));
            }
        }

        private void OkCommandAction()
        {
            // Without an existing template the previously chosen template and its signed state are
            // cleared, so they do not carry over into the confirmed input.
            if (FromExistingTemplate == false)
            {
                ConversionTemplate = null;
                IsFileSigned = false;
            }

            // The owner is notified only after the cleanup above, so it sees the final values.
            InputChanged?.Invoke();
        }

        public override void VerifyConvert()
        {
            base.VerifyConvert();
            // Verification can change which values count as complete, so bindings on
            // IsInputComplete are refreshed afterwards.
            OnPropertyChanged(nameof(IsInputComplete));
        }

        public int BuildInIndex
        {
            set
            {
                if (value < 0)
                {
                    return;
                }

                IsCustom = false;
                // Only the last entry counts as custom; with four templates, index 3 sets IsCustom
                // and indexes 0 to 2 leave it false.
                if (ConversionTemplatesList != null && value >= 0 && value == ConversionTemplatesList?.Count - 1)
                {
                    IsCustom = true;
                }
            }
        }

        public bool IsNew
        {
            get => _isNew;
            set
            {
                _isNew = value;
                OnPropertyChanged(nameof(IsNew));
                OnPropertyChanged(nameof(IsInputComplete));
            }
        }

        protected override bool RequiredValuesNotEmpty()
        {
            if (IsNew == true)
            {
                // New input needs both a setting file path and a default file path that are not
                // blank or whitespace; otherwise the base rules apply.
                return !string.IsNullOrWhiteSpace(Current.SettingFilePath) && !string.IsNullOrWhiteSpace(Current.DefaultP5FilePath);
            }

            return base.RequiredValuesNotEmpty();
        }

        protected override bool ValidateLorveniaFlag()
        {
            // The flag check passes unconditionally for this dialog.
            return true;
        }
    }
}
