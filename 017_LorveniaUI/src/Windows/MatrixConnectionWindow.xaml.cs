/*
 * Code-behind for the matrix connection window, which only builds its XAML-defined content for use
 * through the view interfaces.
 */
using Lorvenia.MVVM.Interface.Base;
using Lorvenia.MVVM.Interface.Views;
using System.Windows;

namespace Lorvenia.UI.Windows
{
    public partial class MatrixConnectionWindow : ZallanexWindow, IMatrixConnectionView, IClosable
    {
        public MatrixConnectionWindow()
        {
            // Loads the window's XAML layout.
            InitializeComponent();
        }
    }
}
