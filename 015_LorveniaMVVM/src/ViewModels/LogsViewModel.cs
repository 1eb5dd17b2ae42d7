/*
 * Collects log entries for display and offers filtering by severity, expand and collapse,
 * clearing, and copying to the clipboard. AddLog appends a LogModel to Logs and raises change
 * notifications for both Logs and LogsView. LogsView is rebuilt from a snapshot of Logs each time
 * it is read, so the UI only sees new or cleared entries after a LogsView notification. Opening
 * the expander marks every entry as read, and entries added while it is open are marked read at
 * once. Single or full copies share one text format built by ProcessLogEntry.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using Lorvenia.Data.Models;
using Lorvenia.MVVM.Base;
using Lorvenia.MVVM.Commands;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.SettingConverter.Interface.Errors;

namespace Lorvenia.MVVM.ViewModels
{
    public class LogsViewModel : ObservableObject, ILogsViewModel
    {
        private bool _expanded;
        public LogsViewModel()
        {
            CopyCommand = new DelegateCommand(CopyToClipboardHandler);
            ClearCommand = new DelegateCommand(ClearCommandHandler);
            ChangeExpanderCommand = new DelegateCommand(ChangeExpanderCommandHandler);
            CopyLogsToClipboardCommand = new DelegateCommand(CopyLogsToClipboard);
            Logs = new List<LogModel>();
        }

        public System.Windows.Input.ICommand CopyCommand { get; set; }
        public System.Windows.Input.ICommand ClearCommand { get; set; }
        public System.Windows.Input.ICommand ChangeExpanderCommand { get; set; }
        public System.Windows.Input.ICommand CopyLogsToClipboardCommand { get; set; }

        public IList<LogModel> Logs { get; set; }

        /// <summary>
        /// All three severity filters start enabled, so every entry is shown at first.
        /// </summary>
        private bool _filterByError = true;
        private bool _filterByInfo = true;
        private bool _filterByWarning = true;

        private void CopyLogsToClipboard()
        {
            List<string> logsAsString = new List<string>();
            // Entries are copied in list order, one per line, with Environment.NewLine between
            // them.
            foreach (var log in Logs)
            {
                logsAsString.Add(ProcessLogEntry(log));
            }

            string logsText = string.Join(Environment.NewLine, logsAsString);
            Clipboard.SetData(DataFormats.Text, logsText);
        }

        private string ProcessLogEntry(LogModel logEntry)
        {
            // Joining a one-element array just yields the message itself.
            string message = string.Join(",", new string[]
                {logEntry.Message});
            // Produces "timestamp level message"; the timestamp uses the invariant culture, so
            // copied text does not depend on the user's regional settings.
            return logEntry.DateTime.ToString(CultureInfo.InvariantCulture) + " " + logEntry.Level.ToString() + " " +
                   message;
        }

        private void ChangeExpanderCommandHandler()
        {
            LogsExpanded = !LogsExpanded;
        }

        public bool LogsExpanded
        {
            get => _expanded;
            set
            {
                _expanded = value;
                OnPropertyChanged(nameof(LogsExpanded));
                // Expanding marks every entry as read, and the Logs notification lets bindings
                // pick up the changed flags; collapsing changes no entry.
                if (value == true && Logs != null)
                {
                    foreach (var log in Logs)
                    {
                        log.Read = true;
                    }

                    OnPropertyChanged(nameof(Logs));
                }
            }
        }

        private void ClearCommandHandler()
        {
            Logs.Clear();
            OnPropertyChanged(nameof(Logs));
            // LogsView is a snapshot, so it must be notified as well or the cleared entries would
            // stay visible.
            OnPropertyChanged(nameof(LogsView));
        }

        private void CopyToClipboardHandler()
        {
            // With nothing selected the clipboard still receives text, an empty string.
            string copyText = SelectedLogItem != null ? ProcessLogEntry(SelectedLogItem) : String.Empty;
            Clipboard.SetData(DataFormats.Text, copyText);
        }

        public LogModel SelectedLogItem { get; set; }

        public void AddLog(ErrorLevel level, 
            string message)
        {
            LogModel log = new LogModel(level, message);

            // An entry that arrives while the list is open counts as already seen.
            if (LogsExpanded)
            {
                log.Read = true;
            }

            Logs.Add(log);
            OnPropertyChanged(nameof(LogsView));
            OnPropertyChanged(nameof(Logs));
        }

        public System.ComponentModel.ICollectionView LogsView
        {
            get 
            {
                // Each read wraps a fresh copy of Logs, so the returned view never follows later
                // changes to the list and callers need a new LogsView notification.
                var view = CollectionViewSource.GetDefaultView(new ObservableCollection<LogModel>(Logs));
                view.Filter = FilterFunction;
                return view;
            }
        }

        public bool FilterFunction(object item)
        {
            // Items that are not LogModel instances, and levels not listed below, are always
            // shown.
            var logModel = item as LogModel;
            if (logModel != null)
            {
                switch (logModel.Level)
                {
                    // Error, Exception and Fatal share one toggle, so turning off FilterByError
                    // hides all three.
                    case ErrorLevel.Error:
                    case ErrorLevel.Exception:
                    case ErrorLevel.Fatal:
                        return this.FilterByError;

                    case ErrorLevel.Warning:
                        return this.FilterByWarning;

                    case ErrorLevel.Info:
                        return this.FilterByInfo;

                    default:
                        return true;
                }
            }
            return true;
        }

        public bool FilterByError 
        {
            get => _filterByError;
            set 
            {
                _filterByError = value;
                OnPropertyChanged(nameof(FilterByError));
                // Raising LogsView makes the view be rebuilt, and the new view applies the changed
                // filter flag.
                OnPropertyChanged(nameof(LogsView));
            }
        }

        public bool FilterByInfo
        { 
            get => _filterByInfo;
            set
            {
                _filterByInfo = value;
                OnPropertyChanged(nameof(FilterByInfo));
                OnPropertyChanged(nameof(LogsView));
            }
        }

        public bool FilterByWarning
        {
            get => _filterByWarning;
            set
            {
                _filterByWarning = value;
                OnPropertyChanged(nameof(FilterByWarning));
                OnPropertyChanged(nameof(LogsView));
            }
        }
    }
}
