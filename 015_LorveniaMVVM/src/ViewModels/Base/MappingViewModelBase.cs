using Lorvenia.MVVM.Base;
using Lorvenia.SettingConverter;

namespace Lorvenia.MVVM.ViewModels.Base
{
    /// <summary>
    /// One mapping page of the template editor, working on the conversion template of the project.
    /// </summary>
    public abstract class MappingViewModelBase : WindowBehaviour
    {
        private ConversionTemplate _template;

        public virtual ConversionTemplate Template
        {
            get => _template;
            set
            {
                _template = value;
                OnPropertyChanged(nameof(Template));
            }
        }
    }
}
