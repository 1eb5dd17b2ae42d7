using System;
using Lorvenia.MVVM.Base;

namespace Lorvenia.MVVM.ViewModels
{
    /// <summary>
    /// A project shown as a tab of the main window: its name, the header the tab shows, and the
    /// request to close it.
    /// </summary>
    public abstract class SelectableViewModel : WindowBehaviour, IDisposable
    {
        private string _projectName;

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

        protected virtual void OnRequestClose()
        {
            RequestClose?.Invoke(this, EventArgs.Empty);
        }

        public virtual void Dispose()
        {
        }
    }
}
