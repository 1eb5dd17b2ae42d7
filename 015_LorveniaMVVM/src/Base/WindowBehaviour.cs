/*
 * Holds a window state plus minimize, maximize, restore and close commands. The first three
 * commands each set CurrentWindowState, which starts as Normal and raises a change notification.
 * The close command passes its IClosable command parameter to Close. The handlers are protected
 * virtual, so subclasses can change what each command does.
 */
using Lorvenia.MVVM.Commands;
using Lorvenia.MVVM.Interface.Base;
using System.Windows;
using System.Windows.Input;

namespace Lorvenia.MVVM.Base
{
    public class WindowBehaviour : ObservableObject
    {
        private WindowState _currentWindowState;

        public ICommand MinimizeCommand { get; set; }

        public ICommand MaximizeCommand { get; set; }

        public ICommand RestoreCommand { get; set; }

        public DelegateCommand<IClosable> CloseCommand { get; set; }

        public WindowBehaviour()
        {
            CurrentWindowState = WindowState.Normal;

            MinimizeCommand = new DelegateCommand(MinimizeWindow);
            MaximizeCommand = new DelegateCommand(MaximizeWindow);
            RestoreCommand = new DelegateCommand(RestoreWindow);
            CloseCommand = new DelegateCommand<IClosable>(Close);
        }

        public WindowState CurrentWindowState
        {
            get { return _currentWindowState; }

            set
            {
                _currentWindowState = value;
                // The notification is raised on every set, even when the value has not changed.
                OnPropertyChanged("CurrentWindowState");
            }
        }

        protected virtual void MinimizeWindow()
        {
            CurrentWindowState = WindowState.Minimized;
        }

        protected virtual void MaximizeWindow()
        {
            CurrentWindowState = WindowState.Maximized;
        }

        protected virtual void RestoreWindow()
        {
            CurrentWindowState = WindowState.Normal;
        }

        protected virtual void Close(IClosable parameter)
        {
            // A null command parameter makes closing a no-op.
            if (parameter != null)
            {
                parameter.Close();
            }
        }
    }
}
