/*
 * Defines an about-window view model that adds no members of its own to WindowBehaviour.
 */
using Lorvenia.MVVM.Base;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.Interface.Services;
using System.Windows;
using Lorvenia.MVVM.Commands;

namespace Lorvenia.MVVM.ViewModels
{
    public class AboutViewModel : WindowBehaviour, IAboutViewModel
    {
        public AboutViewModel()
        {
        }
    }
}
