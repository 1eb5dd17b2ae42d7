/*
 * Contract for showing message boxes: Show and ShowDialog each come with and without an owner
 * Window, taking the same message, title, button, image and default-result arguments.
 */
using VelraBex.Infrastructure.Enums;
using System.Windows;

namespace VelraBex.Common.Presenters
{
    public interface IDialogBoxPresenter
    {
        /// <summary>
        /// 基础的对话框
        /// </summary>
        bool Show(string message, string title, CustomMsgBoxButtons buttons, CustomMsgBoxImgType imgType, CustomMsgBoxResult defaultResult);

        /// <summary>
        /// 基础的对话框
        /// </summary>
        bool Show(Window windowOwner, string message, string title, CustomMsgBoxButtons buttons, CustomMsgBoxImgType imgType, CustomMsgBoxResult defaultResult);
        /// <summary>
        /// Unlike Show, which gives back a bool, this returns the CustomMsgBoxResult itself.
        /// </summary>
        CustomMsgBoxResult ShowDialog(string message, string title, CustomMsgBoxButtons buttons, CustomMsgBoxImgType imgType, CustomMsgBoxResult defaultResult);
        CustomMsgBoxResult ShowDialog(Window windowOwner, string message, string title, CustomMsgBoxButtons buttons, CustomMsgBoxImgType imgType, CustomMsgBoxResult defaultResult);
    }
}
