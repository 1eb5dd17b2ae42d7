/*
 * Puts the injected main view model behind the window's bindings and handles title-bar
 * interaction: the maximize and restore buttons, double-click toggling, and opening context menus
 * below their buttons. The maximize and restore handlers keep the button pair, the height cap and
 * the resize mode in step. The double-click path calls the base window's own state change and then
 * reuses those handlers.
 */
using System.Windows;
using System.Windows.Controls;
using Lorvenia.MVVM.Interface.Base;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.UI.Interfaces;
using Lorvenia.UI.Windows;
using Unity;
// ReSharper disable InconsistentNaming

namespace Lorvenia.UI
{
    public partial class MainWindow : ZallanexWindow, IMainWindow, IClosable
    {
        private readonly IUnityContainer _container;
        private readonly ILoggingService _loggingService;

        public MainWindow(IUnityContainer container, ILoggingService loggingService, IMainViewModel viewModel)
        {
            _container = container;
            _loggingService = loggingService;
            InitializeComponent();
            // Set after InitializeComponent so that the bindings declared in markup resolve
            // against the injected view model.
            DataContext = viewModel;
        }

        private void OnMaximizeClick(object sender, RoutedEventArgs e)
        {
            // Picks the monitor under the middle of the window's top edge and caps the height at
            // that monitor's working area, which leaves out the taskbar; for example, Left 100 and
            // Width 800 give the point (500, Top).
            var screen = global::System.Windows.Forms.Screen.FromPoint(new System.Drawing.Point((int)(Left + Width / 2), (int)Top));
            if (screen != null)
            {
                this.MaxHeight = screen.WorkingArea.Height;
            }
            btnMaximize.Visibility = Visibility.Collapsed;
            btnRestore.Visibility = Visibility.Visible;
            this.ResizeMode = ResizeMode.NoResize;
        }

        private void OnRestoreClick(object sender, RoutedEventArgs e)
        {
            btnRestore.Visibility = Visibility.Collapsed;
            btnMaximize.Visibility = Visibility.Visible;
            this.ResizeMode = ResizeMode.CanResize;
        }

        private void OnMainMenuMouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            // Anchoring the menu to the button makes the Bottom placement open it directly under
            // the button rather than at the mouse position.
            MainMenuButton.ContextMenu.PlacementTarget = MainMenuButton;
            MainMenuButton.ContextMenu.Placement = System.Windows.Controls.Primitives.PlacementMode.Bottom;
            MainMenuButton.ContextMenu.IsOpen = true;
            // Marking the event handled stops it from travelling further, such as to the
            // ZallanexWindowMouseDown drag handler on the same element.
            e.Handled = true;
        }

        private void OnClickShowContext(object sender, RoutedEventArgs e)
        {
            var button = sender as Button;
            // A sender that is not a Button, or a button without a context menu, is ignored.
            if (button?.ContextMenu != null)
            {
                button.ContextMenu.PlacementTarget = button;
                button.ContextMenu.Placement = System.Windows.Controls.Primitives.PlacementMode.Bottom;
                button.ContextMenu.IsOpen = true;
            }
        }

        private void ContentElement_OnMouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            if (e.ClickCount == 2)
            {
                if (this.IsMaximalized)
                {
                    this.Restore();
                    // The click handlers never read their arguments, so passing nulls here only
                    // brings the buttons, height cap and resize mode in line with the new window
                    // state.
                    OnRestoreClick(null,null);
                }
                else
                {
                    this.Maximize();
                    OnMaximizeClick(null,null);
                }
            }
        }
    }
}
