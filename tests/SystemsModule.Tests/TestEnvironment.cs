using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using Studio.Data.Facade;
using Studio.Data.Facade.Connection;
using Studio.Data.Facade.FilesManagement;
using Studio.Infrastructure;
using Studio.Security;
using Studio.View.Library.Classes;
using Xunit;

// The modal-dialog answerer acts on every open form, so the test classes must not run side by side.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace SystemsModule.Tests
{
    /// <summary>
    /// The shell services as Studio.exe registers them (Program.Main), once: Mono writes the event
    /// log into a local folder; the IEC 103 data model of Iec103/ is registered where the IEC 103
    /// driver reads it before the drivers beside the tests load.
    /// </summary>
    internal static class TestEnvironment
    {
        public static readonly string EventLogFolder = NewTempFolder();
        public static readonly ExtensionSiteManager Sites = new ExtensionSiteManager();
        public static readonly DataFacade Facade = new DataFacade();
        public static readonly FilesManager Files = new FilesManager();
        public static readonly string Iec103Folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Iec103");

        /// <summary>
        /// The general module (the system tree's node helpers), installed once as the shell does:
        /// uninstalling it releases the facade's drivers.
        /// </summary>
        public static readonly Studio.View.Module.General.ViewModule General = new Studio.View.Module.General.ViewModule();

        private const string StudioKey = @"SOFTWARE\Zallanex Electric\FennoZa S1 Studio\";

        static TestEnvironment()
        {
            if (Environment.GetEnvironmentVariable("MONO_EVENTLOG_TYPE") == null)
                Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" + EventLogFolder);
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory;
            ServicesManager.RegisterService(typeof(IApplicationController), new ApplicationController());
            ServicesManager.RegisterService(typeof(IExtensionSiteManager), Sites);
            ServicesManager.RegisterService(typeof(IDataFacade), Facade);
            ServicesManager.RegisterService(typeof(IFilesManager), Files);
            ServicesManager.RegisterService(typeof(IConnectionsManager), new ConnectionsManager());
            ServicesManager.RegisterService(typeof(IInternalClipboard), new InternalClipboard());
            DeviceConnectionManager devices = new DeviceConnectionManager();
            ServicesManager.InjectService(devices);
            ServicesManager.RegisterService(typeof(IDeviceConnectionManager), devices);
            Studio.Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp = false;
            ViewModulesCollection.Instance.Add(General);
            ViewModulesCollection.Instance.Install();
        }

        public static void Init()
        {
        }

        private static bool sDriversInitialized;

        /// <summary>
        /// Loads the drivers beside the tests as the main window does once it is shown, with the
        /// IEC 103 data model folder and the files manager's settings folder set first.
        /// </summary>
        public static void InitDrivers()
        {
            if (sDriversInitialized)
                return;
            sDriversInitialized = true;
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(StudioKey + "IEC103 Data Models"))
                key.SetValue("InstallDir", Iec103Folder);
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(StudioKey + @"PSL Editor (Px30)\Directories"))
                key.SetValue("LogDir", NewTempFolder());
            Facade.MainContainer.AppVersion = "5.1.0.0";
            Facade.Initialize(IntPtr.Zero, NewTempFolder());
            Files.Initialize(NewTempFolder());
        }

        public static string NewTempFolder()
        {
            string path = Path.Combine(Path.GetTempPath(), "SystemsModuleTests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(path);
            return path;
        }

        /// <summary>
        /// Runs a worker as the progress dialog does and waits for its end; returns the messages
        /// the dialog would list.
        /// </summary>
        public static string Run(BackgroundOperation worker)
        {
            System.Text.StringBuilder messages = new System.Text.StringBuilder();
            worker.MessageChanged += (sender, e) => messages.AppendLine(e.Content);
            worker.RunWorkerAsync();
            while (worker.IsBusy)
            {
                Application.DoEvents();
                Thread.Sleep(10);
            }
            // The system archive's packer goes back to the program's folder, which is the test
            // host's here; the drivers read their files from the tests' folder.
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory;
            return messages.ToString();
        }

        /// <summary>
        /// Answers Mono's open or save file dialog with a path; other dialogs are left alone.
        /// </summary>
        public static void AnswerFileDialog(Form form, string path)
        {
            Control[] controls = form.Controls.Cast<Control>().ToArray();
            ComboBox fileName = controls.OfType<ComboBox>().FirstOrDefault(c => c.DropDownStyle == ComboBoxStyle.DropDown && !(c.GetType().Name == "DirComboBox"));
            Button accept = controls.OfType<Button>().FirstOrDefault(b => b.Text == "Open" || b.Text == "Save");
            if (fileName == null || accept == null)
                return;
            fileName.Text = path;
            accept.PerformClick();
        }

        /// <summary>
        /// Clicks a dialog's Yes or OK button (the first list entry stays chosen), or the Close
        /// button of a progress dialog whose work has ended.
        /// </summary>
        public static void Accept(Form form)
        {
            string[] texts = { "Yes", "&Yes", "OK", "&OK", Melrovex.Globalization.LanguageResources.GetString("Yes"), Melrovex.Globalization.LanguageResources.GetString("OK"), Melrovex.Globalization.LanguageResources.GetString("Close") };
            Button button = AllControls(form).OfType<Button>().FirstOrDefault(b => b.Visible && b.Enabled && texts.Contains(b.Text));
            if (button != null)
                button.PerformClick();
        }

        public static System.Collections.Generic.IEnumerable<Control> AllControls(Control parent)
        {
            foreach (Control child in parent.Controls)
            {
                yield return child;
                foreach (Control grandChild in AllControls(child))
                    yield return grandChild;
            }
        }

        /// <summary>Lets the window messages run until the condition holds (at most 20 seconds).</summary>
        public static void WaitFor(Func<bool> condition, string what)
        {
            DateTime end = DateTime.Now.AddSeconds(20);
            while (!condition() && DateTime.Now < end)
            {
                Application.DoEvents();
                Thread.Sleep(20);
            }
            Assert.True(condition(), what);
        }

        /// <summary>The texts of a window's controls, one a line.</summary>
        public static string Texts(Control control)
        {
            return control.Text + Environment.NewLine + string.Concat(control.Controls.Cast<Control>().Select(Texts));
        }
    }
}
