using System;
using Lorvenia.MVVM.Base;
using Lorvenia.MVVM.Interface.ViewModels;

namespace Lorvenia.MVVM.ViewModels
{
    /// <summary>
    /// A project shown as a tab of the main window: its name, the header the tab shows, and the
    /// request to close it.
    /// </summary>
    public abstract class SelectableViewModel : WindowBehaviour, ISelectableViewModel, IDisposable
    {
        private string _projectName;
        private bool _isSelected;
        private string _currentPath;

        /// <summary>
        /// Raised when the project asks to be closed.
        /// </summary>
        public event EventHandler RequestClose;

        public virtual string ProjectName
        {
            get => _projectName;
            set
            {
                _projectName = value;
                OnPropertyChanged(nameof(ProjectName));
                OnPropertyChanged(nameof(HeaderLimited));
            }
        }

        public virtual string HeaderLimited => ProjectName;

        /// <summary>
        /// The file the project was opened from or saved to.
        /// </summary>
        public string CurrentPath
        {
            get => _currentPath;
            set
            {
                _currentPath = value;
                OnPropertyChanged(nameof(CurrentPath));
            }
        }

        public bool IsSelected
        {
            get => _isSelected;
            set
            {
                _isSelected = value;
                OnPropertyChanged(nameof(IsSelected));
            }
        }

        protected virtual void OnRequestClose()
        {
            RequestClose?.Invoke(this, EventArgs.Empty);
        }

        public virtual void Dispose()
        {
        }
    }
}
