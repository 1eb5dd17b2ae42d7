using System.Windows;
using Lorvenia.MVVM.Interface.Base;
using Lorvenia.MVVM.Interface.Services;
using Unity;

namespace Lorvenia.MVVM.Services
{
    /// <summary>
    /// Shows dialogs: the view registered for TView is made a window over the view-model, owned
    /// by the Owner window (else the main window), and shown modally.
    /// </summary>
    public class WindowsService : IWindowService
    {
        private readonly IUnityContainer _container;

        public WindowsService(IUnityContainer container)
        {
            _container = container;
        }

        public Window Owner { get; set; }

        public TViewModel ShowDialog<TView, TViewModel>(params object[] parameters)
        {
            TViewModel viewModel = _container.Resolve<TViewModel>();
            (viewModel as IInitializable)?.Initialize(parameters);
            ShowDialog<TView>(viewModel);
            return viewModel;
        }

        public void ShowDialog<TView>(object viewModel)
        {
            Window window = _container.Resolve<TView>() as Window;
            window.DataContext = viewModel;
            Window owner = Owner ?? Application.Current?.MainWindow;
            if (owner != null && owner != window)
            {
                window.Owner = owner;
            }
            window.ShowDialog();
        }
    }
}
