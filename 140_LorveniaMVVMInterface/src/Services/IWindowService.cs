using System.Windows;

namespace Lorvenia.MVVM.Interface.Services
{
    public interface IWindowService
    {
        Window Owner { get; set; }

        /// <summary>
        /// Shows the view of type TView as a dialog over a view-model of type TViewModel
        /// initialized with the parameters, and returns that view-model once the dialog closes.
        /// </summary>
        TViewModel ShowDialog<TView, TViewModel>(params object[] parameters);

        /// <summary>
        /// Shows the view of type TView as a dialog over the given view-model.
        /// </summary>
        void ShowDialog<TView>(object viewModel);
    }
}
