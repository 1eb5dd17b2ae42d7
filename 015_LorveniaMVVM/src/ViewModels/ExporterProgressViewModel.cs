/*
 * Progress view model for export runs. It takes its title from the LabelExporter resource and adds
 * a three-state ExportSuccess result on top of ProgressViewModelBase.
 */
using Lorvenia.MVVM.Interface.Base;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.ViewModels.Base;

namespace Lorvenia.MVVM.ViewModels
{
    public class ExporterProgressViewModel : ProgressViewModelBase, IExporterProgressViewModel
    {
        private bool? _exportSuccess;

        public ExporterProgressViewModel(ISystemService systemService, ILoggingService loggingService,
            IResourceService resourceService)
            : base(systemService, loggingService)
        {
            Title = resourceService.Get("LabelExporter");
        }

        /// <summary>
        /// Enabled only when idle after a successful export; false or null keeps it disabled.
        /// </summary>
        public override bool ShowInFolderEnabled => Idle && ExportSuccess == true;

        public bool? ExportSuccess
        {
            get => _exportSuccess;
            set
            {
                _exportSuccess = value;
                OnPropertyChanged(nameof(ExportSuccess));
                OnPropertyChanged(nameof(ShowInFolderEnabled));
                OnPropertyChanged(nameof(ShowInFolderTooltip));

                // A non-null result ends the run by turning off Endless and Working; null means no
                // result yet and leaves the progress state alone.
                if (value != null)
                {
                    Endless = false;
                    Working = false;
                }
            }
        }
    }
}
