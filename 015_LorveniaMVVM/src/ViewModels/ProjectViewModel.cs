/*
 * Supplies the concrete project view model for ProjectModel. All services and state come from
 * ProjectViewModelBase. The only addition is a write-only BuildInIndex that decides IsCustom from
 * where the selected index falls in ConversionTemplatesList.
 */
using Lorvenia.Data.Models;
using Lorvenia.MVVM.Interface.FilesData;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.Services;
using Lorvenia.MVVM.ViewModels.Base;
using Lorvenia.SettingConverter;
using System;

namespace Lorvenia.MVVM.ViewModels
{
    public class ProjectViewModel : ProjectViewModelBase, IProjectViewModel<ProjectModel>, ISelectableViewModel, IDisposable
    {
        /// <summary>
        /// Passes every dependency to the base constructor unchanged and in the same order, with no
        /// extra setup here.
        /// </summary>
        public ProjectViewModel(Converter converter,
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
            IWatcherService watcherService,
            IProjectPathsService projectPathsService)
            : base(converter, ioStoreService, fileExtensions, windowService, progressViewModel,
                    messageBoxService, messengerService, xmlService, resourceService, settingsService,
                    loggingService, zipService, verificationService, signViewModel, watcherService, projectPathsService)
        { }

        /// <summary>
        /// Has a setter and no getter, so it works only as a binding target that pushes a selected
        /// index. The last template entry counts as the custom choice. For a list of 4, an index of
        /// 3 sets IsCustom to true and an index of 2 sets it to false.
        /// </summary>
        public int BuildInIndex
        {
            set
            {
                // A negative index, such as -1 when a selection is cleared, returns early and
                // leaves IsCustom as it was.
                if(value < 0)
                    return;

                // Resetting first means a null ConversionTemplatesList leaves IsCustom false.
                IsCustom = false;
                if (ConversionTemplatesList != null && value >= 0 && value == ConversionTemplatesList.Count - 1)
                {
                    IsCustom = true;
                }
            }
        }
    }
}
