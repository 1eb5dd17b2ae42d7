using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using Melrovex.Common;
using Studio.Data.Facade;
using Studio.Forms.Main;
using Studio.Infrastructure;
using Studio.Security;
using Studio.View.Library.Classes;
using Studio.View.Library.Panel;
using Xunit;

namespace StudioStart.Tests
{
    public class StartTests
    {
        /// <summary>
        /// Starts this project's exe as a program of its own beside Studio.exe (its Main runs
        /// Studio.exe as the entry assembly of an application domain, below), with its per-user
        /// folders and event log in a temp folder, and returns what it reports.
        /// </summary>
        private static string RunStart(string passwordFile, string step = "")
        {
            string folder = AppDomain.CurrentDomain.BaseDirectory;
            string temp = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "StudioStartTests-" + Guid.NewGuid().ToString("N"))).FullName;
            var info = new ProcessStartInfo("mono", "\"" + Path.Combine(folder, "StudioStart.Tests.exe") + "\"")
            {
                WorkingDirectory = folder,
                UseShellExecute = false,
                RedirectStandardOutput = true
            };
            info.EnvironmentVariables["XDG_CONFIG_HOME"] = Path.Combine(temp, "config");
            info.EnvironmentVariables["XDG_DATA_HOME"] = Path.Combine(temp, "data");
            info.EnvironmentVariables["MONO_EVENTLOG_TYPE"] = "local:" + Path.Combine(temp, "eventlog");
            info.EnvironmentVariables["MONO_IOMAP"] = "all";
            info.EnvironmentVariables["STUDIO_START_PASSWORD_FILE"] = passwordFile;
            info.EnvironmentVariables["STUDIO_START_STEP"] = step;
            try
            {
                using (Process process = Process.Start(info))
                {
                    Task<string> read = process.StandardOutput.ReadToEndAsync();
                    string output = read.Wait(60000) ? read.Result : "no report within 60 s";
                    if (!process.WaitForExit(5000))
                        process.Kill();
                    return output.Trim();
                }
            }
            finally
            {
                Directory.Delete(temp, true);
            }
        }

        [Fact]
        public void TheStartOpensTheMainWindowWithItsPanelsAndModulesAndFileExitClosesIt()
        {
            Assert.Equal("ended=True ready=True main=True panels=ExplorerModule,PropertiesPanelModule,OptionsPanelModule,SearchPanelModule,StartupPanelModule modules=14 left=0 closed=True\nboxes: \nfailure:",
                RunStart("blank"));
        }

        /// <summary>
        /// Ctrl+Tab in the main window while every panel is closed leaves the window working.
        /// </summary>
        [Fact]
        public void CtrlTabWithEveryPanelClosedLeavesTheMainWindowWorking()
        {
            Assert.Equal("ended=True ready=True main=True panels=ExplorerModule,PropertiesPanelModule,OptionsPanelModule,SearchPanelModule,StartupPanelModule modules=14 left=0 closed=True\nboxes: \nfailure:",
                RunStart("blank", "ctrl+tab"));
        }

        [Fact]
        public void WithoutThePasswordFileTheStartReportsItAndCloses()
        {
            Assert.Equal("ended=True ready=False main=False panels= modules=0 left=0 closed=True\nboxes: Error | \nfailure:",
                RunStart("none"));
        }

        /// <summary>
        /// The child. STUDIO_START_PASSWORD_FILE is "blank" (the password file as the installer
        /// writes it) or "none" (no password file); the command line stays empty, since the program
        /// opens the files named on it.
        /// </summary>
        public static int Main()
        {
            string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Studio.exe");
            AppDomain domain = AppDomain.CreateDomain("Studio", null,
                new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, ConfigurationFile = exe + ".config" });
            domain.SetData("exe", exe);
            domain.DoCallBack(StartRun.Run);
            Console.WriteLine(domain.GetData("report"));
            Console.Out.Flush();
            // A message loop left running must not keep the process alive.
            Environment.Exit(0);
            return 0;
        }
    }

    /// <summary>
    /// Runs in the Studio application domain: writes the password file as the installer does
    /// (a blank password, through the program's own password manager) or removes it, then runs Studio.exe as the
    /// domain's entry assembly on an STA thread with a Forms timer made on that thread first. The
    /// timer closes any modal box the start raises (noting its title), brings the main window up
    /// from the start page once it is ready and clicks File/Exit, and ends the thread's message
    /// loop after 40 seconds, so nothing waits forever.
    /// </summary>
    public class StartRun
    {
        private bool mReady, mMainShown;
        private string mPanels = string.Empty, mBoxes = string.Empty;
        private int mModules;

        public static void Run()
        {
            string exe = (string)AppDomain.CurrentDomain.GetData("exe");
            Environment.CurrentDirectory = Path.GetDirectoryName(exe);
            Assembly studio = typeof(MainForm).Assembly;
            string passwordFolder = AppData.CommonAppDataPath(
                studio.GetCustomAttribute<AssemblyCompanyAttribute>().Company,
                studio.GetCustomAttribute<AssemblyProductAttribute>().Product,
                studio.GetName().Version.ToString());
            string passwordFile = Path.Combine(passwordFolder, "Configuration.bin");
            byte[] kept = File.Exists(passwordFile) ? File.ReadAllBytes(passwordFile) : null;
            if (Environment.GetEnvironmentVariable("STUDIO_START_PASSWORD_FILE") == "blank")
                new PasswordManager(new FilePasswordProvider(passwordFolder)).OverwritePassword(" ");
            else
                File.Delete(passwordFile);
            Studio.Settings.Properties.Settings.Default.ShowDisclaimer = false;
            Studio.Settings.Properties.Settings.Default.PromptBeforeClosingApp = false;

            var run = new StartRun();
            bool ended = false, closed = false;
            int left = -1;
            string failure = null;
            var thread = new Thread(() =>
            {
                try
                {
                    var timer = new System.Windows.Forms.Timer { Interval = 200 };
                    int ticks = 0;
                    timer.Tick += (sender, e) => run.OnTick(++ticks);
                    timer.Start();
                    AppDomain.CurrentDomain.ExecuteAssembly(exe);
                    timer.Stop();
                    left = ViewModulesCollection.Instance.Count;
                    closed = MainForm.Instance.IsDisposed;
                }
                catch (Exception exception)
                {
                    failure = exception.ToString();
                }
            });
            thread.IsBackground = true;
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            ended = thread.Join(TimeSpan.FromSeconds(50));

            if (kept != null)
                File.WriteAllBytes(passwordFile, kept);
            else
                File.Delete(passwordFile);
            AppDomain.CurrentDomain.SetData("report", string.Format(
                "ended={0} ready={1} main={2} panels={3} modules={4} left={5} closed={6}\nboxes: {7}\nfailure: {8}",
                ended, run.mReady, run.mMainShown, run.mPanels, run.mModules, left, closed, run.mBoxes, failure));
        }

        private void OnTick(int ticks)
        {
            foreach (Form modal in Application.OpenForms.Cast<Form>().Where(f => f.Modal && f.Visible).ToList())
            {
                mBoxes += modal.Text + " | ";
                modal.Close();
            }
            MainForm main = MainForm.Instance;
            IApplicationController controller = ServicesManager.Get<IApplicationController>();
            // A tick can come from a message pump inside a swap of the two windows: it waits
            // until the swap is over.
            if (!mReady && ServicesManager.Get<IDataFacade>().IsInitialized && !main.LockInterface && controller.IsStartPageActive
                && !controller.IsWindowBeingSwapped)
            {
                mReady = true;
                // The start page's "main page" link: the main window takes its place.
                controller.SwapMainForm();
                mMainShown = main.Visible && !controller.IsStartPageActive;
                mPanels = string.Join(",", PanelsManager.Instance.Panels.Cast<IPanelViewModule>().Select(p => p.Name));
                mModules = ViewModulesCollection.Instance.Count;
                if (Environment.GetEnvironmentVariable("STUDIO_START_STEP") == "ctrl+tab")
                {
                    foreach (WinFormsUI.Docking.DockContent content in main.DockingPanel.Contents.OfType<WinFormsUI.Docking.DockContent>().ToList())
                        content.Hide();
                    // the key as the window gets it (KeyPreview)
                    typeof(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(main, new object[] { new KeyEventArgs(Keys.Control | Keys.Tab) });
                }
                var file = (ToolStripMenuItem)main.MenuStrip.Items["mFileTSMI"];
                file.DropDownItems["mExitTSMI"].PerformClick();
            }
            if (ticks == 200)
                Application.ExitThread();
        }
    }
}
