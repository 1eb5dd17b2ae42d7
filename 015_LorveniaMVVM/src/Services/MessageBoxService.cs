/*
 * Shows a modal message box. It resolves a view and a view model from the Unity container, binds
 * them, copies the caller's options onto the view model and returns the view model's result once
 * the dialog closes. GetDefaultOptions gives callers an options object from the same container to
 * fill in before calling Show.
 */
using Lorvenia.MVVM.Interface.Services;
using Unity;
using System.Windows;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.Interface.Views;

namespace Lorvenia.MVVM.Services
{
    public class MessageBoxService : IMessageBoxService
    {
        private readonly IUnityContainer _container;

        public MessageBoxService(IUnityContainer container)
        {
            _container = container;
        }

        public Interface.Enums.ActionResult Show(IMessageBoxOptions options)
        {
            IMessageBoxView view = _container.Resolve<IMessageBoxView>();
            IMessageBoxViewModel vm = _container.Resolve<IMessageBoxViewModel>();
            view.DataContext = vm;

            vm.ActionType = options.ActionType;
            vm.ActionOption = options.ActionOption;
            vm.Content = options.Content;
            vm.Title = options.Title;

            // ShowDialog blocks until the window closes, so ActionResult is read only after the
            // user has acted.
            view.ShowDialog();
            return vm.ActionResult;
        }

        public IMessageBoxOptions GetDefaultOptions()
        {
            return _container.Resolve<IMessageBoxOptions>();
        }
    }
}
