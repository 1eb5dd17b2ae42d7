/*
 * Code-behind for the safety warning window, which builds its XAML content and supplies a handler
 * that closes it.
 */
using Lorvenia.MVVM.Interface.Views;
using System.Windows;

namespace Lorvenia.UI.Windows
{
    public partial class SafetyWarningWindow : ZallanexWindow, ISafetyWarningView
    {
        public SafetyWarningWindow()
        {
            InitializeComponent();
        }
        /// <summary>
        /// Its signature matches a routed event handler, so the markup can wire it to a control's
        /// event.
        /// </summary>
        public void CloseMe(object sender, RoutedEventArgs e)
        {
            Close();
        }
    }
}
