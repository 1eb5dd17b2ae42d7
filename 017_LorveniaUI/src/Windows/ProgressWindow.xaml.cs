/*
 * A progress dialog that implements IProgressView, focuses its OK button and positions itself
 * against the application's main window. Centering runs in the constructor and again in
 * OnSourceInitialized, once the window has a source. The close handler simply closes the dialog.
 */
using System;
using System.Windows;
using Lorvenia.MVVM.Interface.Views;

namespace Lorvenia.UI.Windows
{
    /// <summary>
    /// Interaction logic for ProgressWindow.xaml
    /// </summary>
    public partial class ProgressWindow : ZallanexWindow, IProgressView
    {
        public ProgressWindow()
        {
            InitializeComponent();
            OkButton.Focus();
            CenterWindowOnScreen();
        }

        protected override void OnSourceInitialized(EventArgs e)
        {
            base.OnSourceInitialized(e);
            CenterWindowOnScreen();
        }

        private void OnCloseClick(object sender, RoutedEventArgs e)
        {
            Close();
        }

        private void CenterWindowOnScreen()
        {
            var owner = Application.Current.MainWindow;
            // The screen is looked up from the main window's top-left corner, so the working area
            // belongs to the monitor holding that corner.
            var currentScreen = System.Windows.Forms.Screen.FromPoint(new System.Drawing.Point((int)owner.Left, (int)owner.Top));
            if (currentScreen != null)
            {
                var screenRect = currentScreen.WorkingArea;
                // A maximized owner centers the dialog on the monitor's working area, using the
                // declared Width and Height.
                if (owner.WindowState == WindowState.Maximized)
                {
                    double screenWidth = screenRect.Width;
                    double screenHeight = screenRect.Height;
                    var w = Width;
                    var h = Height;
                    // center
                    Left = screenRect.Left + screenWidth / 2 - w / 2;
                    Top = screenRect.Top + screenHeight / 2 - h / 2;
                    return;
                }
            }
            // center
            Left = owner.Left + (owner.Width - ActualWidth) / 2;
            Top = owner.Top + (owner.Height - ActualHeight) / 2;
        }
    }
}
