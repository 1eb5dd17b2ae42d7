/*
 * Code-behind for the matrix picker window, which builds its XAML content and attaches itself to
 * the application's main window as a centred child dialog.
 */
using Lorvenia.MVVM.Interface.Base;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.Interface.Views;
using System.Windows;

namespace Lorvenia.UI.Windows
{
    public partial class MatrixPickerWindow : ZallanexWindow, IClosable, IMatrixPickerView
    {
        public MatrixPickerWindow()
        {
            InitializeComponent();
            // Makes the main window the owner, so this window stays above it and is minimized with
            // it.
            Owner = Application.Current.MainWindow;
            // Centres on the owner set above.
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
        }
    }
}
