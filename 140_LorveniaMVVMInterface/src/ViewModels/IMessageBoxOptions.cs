using Lorvenia.MVVM.Interface.Enums;

namespace Lorvenia.MVVM.Interface.ViewModels
{
    public interface IMessageBoxOptions
    {
        ActionOption ActionOption { get; set; }

        ActionType ActionType { get; set; }

        string Title { get; set; }

        string Content { get; set; }
    }
}
