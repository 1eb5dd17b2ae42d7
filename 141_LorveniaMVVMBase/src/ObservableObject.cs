using System.ComponentModel;

namespace Lorvenia.MVVM.Base
{
    /// <summary>
    /// Base of every bindable object: raises PropertyChanged for a property name.
    /// </summary>
    public abstract class ObservableObject : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected virtual void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
