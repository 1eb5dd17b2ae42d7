/*
 * Shows an about box owned by the main window and fills its labels only after its content has
 * first rendered.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using System.Windows;
using Lorvenia.MVVM.Interface.Views;

namespace Lorvenia.UI.Windows
{
    /// <summary>
    /// Interaction logic for AboutWindow.xaml
    /// </summary>
    public partial class AboutWindow : ZallanexWindow, IAboutView
    {
        #region Constructors

        public AboutWindow()
        {
            InitializeComponent();
            Owner = Application.Current.MainWindow;
        }

        #endregion

        #region Methods

        protected override void OnContentRendered(EventArgs e)
        {
            base.OnContentRendered(e);

            // The version comes from the running assembly's metadata, while the build comes from
            // the file-version resource of the file at its location, so the two can differ.
            var assemble = Assembly.GetExecutingAssembly();   
            var fileVersionInfo = FileVersionInfo.GetVersionInfo(assemble.Location);

            AppName.Content = Properties.Settings.Default.AppName;
            AppVersion.Content = assemble.GetName().Version.ToString();
            AppBuild.Content = fileVersionInfo.FileVersion;
            AppCommit.Content = Properties.Resources.CurrentCommit;
        }

        #endregion
    }
}
