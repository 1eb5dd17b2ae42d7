/*
 * Static front for message boxes: each call resolves IDialogBoxPresenter from the IoC container
 * and forwards the message, title, button set, icon and default result to it. Show returns the
 * presenter's bool, while ShowDialog returns which CustomMsgBoxResult was chosen. Optional
 * arguments default to a single Ok button, an Information icon and an Unknown default result.
 */
using VelraBex.Common.Presenters;
using VelraBex.Infrastructure.Enums;
using System.Windows;

namespace VelraBex.Common.Dialog
{
    public static class CustomMessageBox
    {       
        /// <summary>
        /// Expression-bodied, so the presenter is looked up again on every call instead of being
        /// cached; before IoC.RegisterContainer has run, IoC.Resolve yields null here.
        /// </summary>
        private static IDialogBoxPresenter _dialogMessageService => IoC.Resolve<IDialogBoxPresenter>();

        public static bool Show(string message, string title = "", CustomMsgBoxButtons buttons = CustomMsgBoxButtons.Ok, CustomMsgBoxImgType imgType = CustomMsgBoxImgType.Information, CustomMsgBoxResult defaultResult = CustomMsgBoxResult.Unknown) => 
            _dialogMessageService.Show(message, title, buttons, imgType, defaultResult);

        public static bool Show(Window ownerWindow, string message, string title, CustomMsgBoxButtons buttons = CustomMsgBoxButtons.Ok, CustomMsgBoxImgType imgType = CustomMsgBoxImgType.Information, CustomMsgBoxResult defaultResult = CustomMsgBoxResult.Unknown) => 
            _dialogMessageService.Show(message, title, buttons, imgType, defaultResult);

        public static CustomMsgBoxResult ShowDialog(string message, string title = "", CustomMsgBoxButtons buttons = CustomMsgBoxButtons.Ok, CustomMsgBoxImgType imgType = CustomMsgBoxImgType.Information, CustomMsgBoxResult defaultResult = CustomMsgBoxResult.Unknown) => 
            _dialogMessageService.ShowDialog(message, title, buttons, imgType, defaultResult);

        public static CustomMsgBoxResult ShowDialog(Window ownerWindow, string message, string title, CustomMsgBoxButtons buttons = CustomMsgBoxButtons.Ok, CustomMsgBoxImgType imgType = CustomMsgBoxImgType.Information, CustomMsgBoxResult defaultResult = CustomMsgBoxResult.Unknown) => 
            _dialogMessageService.ShowDialog(message, title, buttons, imgType, defaultResult);

    }

    
}
