using System;
using Lorvenia.MVVM.Interface.Enums;

namespace Lorvenia.MVVM.Interface.ViewModels
{
    public interface IMessageBoxViewModel
    {
        ActionOption ActionOption { get; set; }

        ActionType ActionType { get; set; }

        ActionResult ActionResult { get; set; }

        string Title { get; set; }

        string Content { get; set; }

        /// <summary>
        /// Raised when a button closes the message box.
        /// </summary>
        event EventHandler RequestClose;
    }
}
