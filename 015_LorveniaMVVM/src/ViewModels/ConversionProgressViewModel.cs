/*
 * Drives the progress display for a conversion run and adds a report action on top of the shared
 * progress behaviour from ProgressViewModelBase. The constructor wires the base class's additional
 * action command to ShowReportHandler and takes its label and the window title from resource keys.
 * Setting ReportFilePath refreshes the tooltip, and setting ConversionSuccess refreshes whether
 * the show-in-folder action is enabled. When the report action runs, it opens the report file if
 * it exists; otherwise it shows a warning box naming the missing path.
 */
using Lorvenia.MVVM.Commands;
using Lorvenia.MVVM.Interface.Enums;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.ViewModels.Base;
using System.Diagnostics;
using System.IO;

namespace Lorvenia.MVVM.ViewModels
{
    public class ConversionProgressViewModel : ProgressViewModelBase, IConversionProgressViewModel, IProgressViewModel
    {
        private string _reportFilePath;

        private readonly IMessageBoxService _messageBoxService;

        private readonly IResourceService _resourceService;

        /// <summary>
        /// Has three states, and only true enables ShowInFolderEnabled; null and false both disable
        /// it.
        /// </summary>
        private bool? _conversionSuccess;

        /// <summary>
        /// Starts as true, so a report is assumed to exist until a caller sets this to false.
        /// </summary>
        private bool _hasReport = true;

        public ConversionProgressViewModel(
            ISystemService systemService,
            ILoggingService loggingService,
            IMessageBoxService messageBoxService,
            IResourceService resourceService)
            : base(systemService, loggingService)
        {
            _messageBoxService = messageBoxService;
            _resourceService = resourceService;

            AdditionalActionCommand = new DelegateCommand(ShowReportHandler);
            AdditionalActionLabel = _resourceService.Get("LabelShowReport");
            Title = _resourceService.Get("LabelConverter");
        }

        /// <summary>
        /// Combines the base Idle flag with a strict true check. The ConversionSuccess setter
        /// raises this property's change so bound controls re-evaluate it.
        /// </summary>
        public override bool ShowInFolderEnabled => Idle && ConversionSuccess == true;

        public string ReportFilePath
        {
            get => _reportFilePath;
            set
            {
                _reportFilePath = value;
                OnPropertyChanged(nameof(ReportFilePath));
                // The tooltip is computed from the path, so it is flagged here instead of being
                // stored.
                OnPropertyChanged(nameof(AdditionalActionTooltip));
                OnPropertyChanged(nameof(ConversionSuccess));
            }
        }

        public bool? ConversionSuccess
        {
            get => _conversionSuccess;
            set
            {
                _conversionSuccess = value;
                OnPropertyChanged(nameof(ConversionSuccess));
                OnPropertyChanged(nameof(ShowInFolderEnabled));
            }
        }

        public override string AdditionalActionTooltip
        {
            get
            {
                var result = string.Empty;

                // A null or empty path yields an empty tooltip. Otherwise the path fills the
                // resource pattern's first placeholder.
                if (!string.IsNullOrEmpty(_reportFilePath))
                {
                    result = string.Format(_resourceService.Get("PatternReportFileMessage"), _reportFilePath);
                }

                return result;
            }
        }

        private void ShowReportHandler()
        {
            // File.Exists returns false for a null or empty path, so an unset path takes the
            // warning branch.
            if (File.Exists(ReportFilePath))
            {
                Process.Start(ReportFilePath);
            }
            else
            {
                // Starts from the service's default options and overrides only the button set,
                // icon type, title and text.
                var options = _messageBoxService.GetDefaultOptions();
                options.ActionOption = ActionOption.Ok;
                options.ActionType = ActionType.Warning;
                options.Title = _resourceService.Get("ErrorShowReportTitle");
                options.Content = string.Format(_resourceService.Get("PatternReportFileErrorMessage"), ReportFilePath);
                _messageBoxService.Show(options);
            }
        }

        public bool HasReport
        {
            get => _hasReport;
            set
            {
                _hasReport = value;
                OnPropertyChanged(nameof(HasReport));
            }
        }
    }
}
