using System;
using System.Windows;
using System.Windows.Controls;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.Interface.Views;

namespace Lorvenia.UI.Windows
{
    /// <summary>
    /// Interaction logic for MessageBoxWindow.xaml
    /// This is an ordinary window (not based from base window) so that it is usable
    /// even if there is no context (i.e. no underlying Lorvenia MainView).
    /// </summary>
    public partial class MessageBoxWindow : ZallanexWindow, IMessageBoxView
    {

        #region Constructors

        /// <summary>
        /// Owner and startup location are set before InitializeComponent, so they are in place
        /// before the window is shown; the main window may not be fully set up yet.
        /// </summary>
        public MessageBoxWindow()
        {
            // Parent - equals to current main window - most of main window setting is not initialized yet!
            if (Application.Current.MainWindow != this)
                Owner = Application.Current.MainWindow;
            // Show centered over the parent
            WindowStartupLocation = WindowStartupLocation.CenterOwner;

            InitializeComponent();
        }

        #endregion

        #region Implementation of IView

        /// <summary>
        /// Explicit IView implementation: assigning through the interface also hooks the close
        /// request, while setting DataContext directly does not.
        /// </summary>
        object IView.DataContext
        {
            get { return DataContext; }
            set
            {
                DataContext = value;

                // Only a message box view model can ask to close; any other value is just stored
                // as the data context.
                if (value is IMessageBoxViewModel viewModel)
                {
                    // Each assignment adds another handler, so setting the same view model twice
                    // closes the window from two handlers.
                    AttachEvents(viewModel);
                }
            }
        }

        #endregion

        #region Methods

        private void AttachEvents(IMessageBoxViewModel messageBoxViewModel)
        {
            messageBoxViewModel.RequestClose += OnCloseRequest;
        }

        /// <summary>
        /// Closing from the view model's request keeps the view model free of any window reference.
        /// </summary>
        private void OnCloseRequest(object sender, EventArgs e)
        {
            Close();
        }

        #endregion
     
    }
}
