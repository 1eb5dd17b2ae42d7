/*
 * Code-behind for the settings window, which builds its XAML content and opens as a child dialog
 * centred on the application's main window.
 */
using Lorvenia.MVVM.Interface.Base;
using Lorvenia.MVVM.Interface.Views;
using System.Windows;

namespace Lorvenia.UI.Windows
{
    public partial class SettingsWindow : ZallanexWindow, ISettingsView, IClosable
    {
        public SettingsWindow()
        {
            InitializeComponent();
            // Owning the window keeps it above the main window.
            Owner = Application.Current.MainWindow;
            // Centres on the owner assigned above.
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
        }
    }
}
