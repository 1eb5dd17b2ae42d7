using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Studio.Data.Facade;
using Studio.Forms.Main;
using Studio.Infrastructure;
using Studio.View.Library.Classes;
using Xunit;

namespace StudioStart.Tests
{
    public class StartTests
    {
        /// <summary>
        /// Starts this project's exe (its Main runs Studio.exe's own start, below) as a program of
        /// its own beside Studio.exe, so the start finds the program's folder, language files and
        /// panels as when Studio.exe is started, and reads what it reports.
        /// </summary>
        [Fact]
        public void TheStartOpensTheMainWindowWithItsPanelsAndModulesAndFileExitClosesIt()
        {
            string folder = AppDomain.CurrentDomain.BaseDirectory;
            var info = new ProcessStartInfo("mono", "\"" + Path.Combine(folder, "StudioStart.Tests.exe") + "\"")
            {
                WorkingDirectory = folder,
                UseShellExecute = false,
                RedirectStandardOutput = true
            };
            using (Process process = Process.Start(info))
            {
                if (!process.WaitForExit(60000))
                    process.Kill();
                string[] report = process.StandardOutput.ReadToEnd().Split('\n');
                Assert.True(report[0].Trim() == "ended=True ready=True explorer=True modules=13 left=0 closed=True", string.Join("\n", report));
            }
        }

        public static int Main()
        {
            var run = new StartRun();
            run.Start(typeof(MainForm).Assembly.Location);
            Console.WriteLine("ended={0} ready={1} explorer={2} modules={3} left={4} closed={5}",
                run.Ended, run.Ready, run.ExplorerInstalled, run.ModulesInstalled, run.ModulesLeft, run.MainFormClosed);
            Console.WriteLine("boxes: {0}", run.Boxes);
            Console.WriteLine("failure: {0}", run.Failure);
            Console.Out.Flush();
            // A message loop left running must not keep the process alive.
            Environment.Exit(0);
            return 0;
        }
    }

    /// <summary>
    /// Runs Studio.exe's Main on an STA thread with a Forms timer made on that
    /// thread before Main starts. The timer closes any modal box the start raises (noting its
    /// title), clicks File/Exit once the window is ready, and ends the thread's message loop after
    /// 40 seconds, so nothing waits forever.
    /// </summary>
    public class StartRun
    {
        public bool Ended, Ready, ExplorerInstalled, MainFormClosed;
        public int ModulesInstalled, ModulesLeft = -1;
        public string Boxes = string.Empty, Failure;

        public void Start(string exe)
        {
            if (Environment.GetEnvironmentVariable("MONO_EVENTLOG_TYPE") == null)
                Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" + Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "StudioStartTests-" + Guid.NewGuid().ToString("N"))).FullName);
            Environment.CurrentDirectory = Path.GetDirectoryName(exe);
            Studio.Settings.Properties.Settings.Default.ShowDisclaimer = false;
            Studio.Settings.Properties.Settings.Default.PromptBeforeClosingApp = false;

            var thread = new Thread(() =>
            {
                try
                {
                    var timer = new System.Windows.Forms.Timer { Interval = 200 };
                    int ticks = 0;
                    timer.Tick += (sender, e) => OnTick(++ticks);
                    timer.Start();
                    typeof(MainForm).Assembly.EntryPoint.Invoke(null, null);
                    timer.Stop();
                    ModulesLeft = ViewModulesCollection.Instance.Count;
                    MainFormClosed = MainForm.Instance.IsDisposed;
                }
                catch (Exception exception)
                {
                    Failure = exception.ToString();
                }
            });
            thread.IsBackground = true;
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            Ended = thread.Join(TimeSpan.FromSeconds(50));
        }

        private void OnTick(int ticks)
        {
            foreach (Form modal in Application.OpenForms.Cast<Form>().Where(f => f.Modal && f.Visible).ToList())
            {
                Boxes += modal.Text + " | ";
                modal.Close();
            }
            MainForm main = MainForm.Instance;
            if (!Ready && ServicesManager.Get<IDataFacade>().IsInitialized && !main.LockInterface)
            {
                Ready = true;
                ExplorerInstalled = ServicesManager.Get<IExtensionSiteManager>().Contains(KnownExtensionSites.PanelExplorer);
                ModulesInstalled = ViewModulesCollection.Instance.Count;
                var file = (ToolStripMenuItem)main.MenuStrip.Items["mFileTSMI"];
                file.DropDownItems["mExitTSMI"].PerformClick();
            }
            if (ticks == 200)
                Application.ExitThread();
        }
    }
}
