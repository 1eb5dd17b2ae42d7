using Lorvenia.MVVM.Interface.Enums;
using Lorvenia.MVVM.Interface.ViewModels;

namespace Lorvenia.MVVM.Generic
{
    /// <summary>
    /// What a message box shows: the buttons, the kind of message, its title and text.
    /// </summary>
    public class MessageBoxOptions : IMessageBoxOptions
    {
        public ActionOption ActionOption { get; set; } = ActionOption.Ok;

        public ActionType ActionType { get; set; } = ActionType.Info;

        public string Title { get; set; }

        public string Content { get; set; }
    }
}
