using System;
using System.Threading;
using System.Windows.Forms;
using Studio.Data.Facade;
using Studio.Data.Facade.Connection;
using Studio.Data.Facade.FilesManagement;
using Studio.Dialogs;
using Studio.Forms.Main;
using Studio.Forms.StartPage;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.Security;
using Studio.View.Controls;

namespace Studio.Init
{
    /// <summary>
    /// The start of the main program: exception handlers, language, the shell services the
    /// presenters and modules get injected, then the main window, the start page and the glass
    /// overlay.
    /// </summary>
    internal static class Program
    {
        [STAThread]
        internal static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.ThreadException += OnThreadException;
            AppDomain.CurrentDomain.UnhandledException += OnUnhandledException;

            Studio.Globalization.Language.Setup();

            // The presenters read these services in their constructors, so they are registered
            // before MainForm.Instance is first touched.
            ApplicationController applicationController = new ApplicationController();
            ServicesManager.RegisterService(typeof(IApplicationController), applicationController);
            ServicesManager.RegisterService(typeof(IExtensionSiteManager), new ExtensionSiteManager());
            ServicesManager.RegisterService(typeof(IDataFacade), new DataFacade());
            ServicesManager.RegisterService(typeof(IFilesManager), new FilesManager());
            ServicesManager.RegisterService(typeof(IConnectionsManager), new ConnectionsManager());
            ServicesManager.RegisterService(typeof(IPasswordManager), new PasswordManager());
            ServicesManager.RegisterService(typeof(IInternalClipboard), new InternalClipboard());
            DeviceConnectionManager deviceConnectionManager = new DeviceConnectionManager();
            ServicesManager.InjectService(deviceConnectionManager);
            ServicesManager.RegisterService(typeof(IDeviceConnectionManager), deviceConnectionManager);

            applicationController.MainForm = MainForm.Instance;
            applicationController.StartPageForm = StartPageForm.Instance;
            GlassForm.Instance.Size = MainForm.Instance.ClientSize;

            // The main window is shown before the message loop starts: its first showing runs the
            // queued initialisation, which may already close the program (no password file, the
            // disclaimer declined), and Mono's loop never ends for a main form closed before it
            // starts. The loop ends when the main window closes.
            MainForm.Instance.FormClosed += (sender, e) => Application.ExitThread();
            MainForm.Instance.Show();
            if (!MainForm.Instance.IsDisposed)
                Application.Run();
        }

        private static void OnThreadException(object sender, ThreadExceptionEventArgs e)
        {
            ShowException(e.Exception);
        }

        private static void OnUnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            ShowException(e.ExceptionObject as Exception);
        }

        /// <summary>
        /// Logs the exception and shows it; Abort ends the program, Retry and Ignore go on.
        /// </summary>
        private static void ShowException(Exception exception)
        {
            EventLogger.Instance.WriteException(exception);
            using (ExceptionInfoDialog dialog = new ExceptionInfoDialog(exception))
            {
                if (dialog.ShowDialog() == DialogResult.Abort)
                    Application.Exit();
            }
        }
    }
}
