using Lorvenia.MVVM.Base;

namespace Lorvenia.Data.Models
{
    /// <summary>
    /// A named choice that can be ticked, e.g. in a filter list.
    /// </summary>
    public class CheckableModel : ObservableObject
    {
        private bool _isChecked;

        public string Name { get; set; }

        public bool IsChecked
        {
            get => _isChecked;
            set
            {
                _isChecked = value;
                OnPropertyChanged(nameof(IsChecked));
            }
        }
    }
}
