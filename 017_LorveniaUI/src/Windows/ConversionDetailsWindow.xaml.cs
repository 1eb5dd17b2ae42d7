/*
 * Code-behind for the conversion details window, which only builds its XAML-defined content and
 * exposes it through the view interfaces.
 */
using Lorvenia.MVVM.Interface.Base;
using Lorvenia.MVVM.Interface.Views;
using System.Windows;

namespace Lorvenia.UI.Windows
{
    public partial class ConversionDetailsWindow : ZallanexWindow, IClosable, IConversionDetailsView
    {
        public ConversionDetailsWindow()
        {
            // Loads the window's XAML layout.
            InitializeComponent();
        }
    }
}
