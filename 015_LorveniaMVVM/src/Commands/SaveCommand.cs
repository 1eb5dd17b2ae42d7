using System;
using System.Windows.Input;
using Microsoft.Win32;

namespace Lorvenia.MVVM.Commands
{
    /// <summary>
    /// Saves to a file: to the path given as parameter, else to the one picked in a save dialog
    /// with the filter; nothing runs when the dialog is cancelled.
    /// </summary>
    public class SaveCommand : ICommand
    {
        private readonly Action<string> _save;
        private readonly string _filter;

        public SaveCommand(Action<string> save, string filter)
        {
            _save = save;
            _filter = filter;
        }

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public bool CanExecute(object parameter)
        {
            return true;
        }

        public void Execute(object parameter)
        {
            string path = parameter as string;
            if (string.IsNullOrEmpty(path))
            {
                SaveFileDialog dialog = new SaveFileDialog { Filter = _filter };
                if (dialog.ShowDialog() != true)
                {
                    return;
                }
                path = dialog.FileName;
            }
            _save(path);
        }
    }
}
