using Lorvenia.SettingConverter;

namespace Lorvenia.MVVM.Interface.ViewModels
{
    public interface IConversionDetailsModelView
    {
        bool Canceled { get; }

        string FilePath { get; set; }

        ConversionTemplate Template { get; set; }
    }
}
