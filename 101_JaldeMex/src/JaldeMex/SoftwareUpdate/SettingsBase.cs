using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace JaldeMex.SoftwareUpdate
{
    /// <summary>
    /// Base of the view models: change notification for bindings.
    /// </summary>
    public abstract class SettingsBase : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
