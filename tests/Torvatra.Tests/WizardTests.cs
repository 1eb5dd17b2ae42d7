using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using TORVATRA.MVP;
using TORVATRA.Wizard;
using Xunit;

namespace Torvatra.Tests
{
    /// <summary>
    /// The wizard program against the running service: its start, and operations driven through its pages as the user
    /// clicks them.
    /// </summary>
    [Collection("service")]
    public class WizardTests
    {
        private readonly ServiceFixture mService;

        public WizardTests(ServiceFixture service)
        {
            mService = service;
        }

        [Fact]
        public void TheProgramStartsAndKeepsItsWindowOpen()
        {
            string folder = Path.GetDirectoryName(new Uri(typeof(WizardTests).Assembly.CodeBase).LocalPath);
            ProcessStartInfo start = new ProcessStartInfo("mono", "TORVATRA.exe") { WorkingDirectory = folder, UseShellExecute = false };
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (Process program = Process.Start(start))
            {
                bool exited = program.WaitForExit(8000);
                if (!exited)
                {
                    program.Kill();
                }
                Assert.False(exited, "the program ended with " + (exited ? program.ExitCode.ToString() : string.Empty));
            }
            mService.WaitUntilIdle();
        }

        [Fact]
        public void IndexesAFolderThroughTheWizard()
        {
            string tree = Path.Combine(mService.Root, Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(tree, "Courier", "P341"));
            File.WriteAllText(Path.Combine(tree, "Courier", "P341", "P341EN.LNG"), "Model: P341\nLanguage: English\n\nmenu text");

            RunWizard(wizard =>
            {
                // The wizard lists the installed models first and then offers the operations.
                WaitForPage(wizard, "Welcome");
                Click(wizard, "mIndexModelsRadioButton");
                wizard.Invoke(new MethodInvoker(wizard.MoveNext));
                WaitForPage(wizard, "IndexModels");
                wizard.Invoke(new MethodInvoker(() => Find<TextBox>(wizard, "mIndexTextBox").Text = tree));
                wizard.Invoke(new MethodInvoker(wizard.MoveNext));
                WaitFor(() => File.Exists(Path.Combine(tree, "Index", "index.xml")));
            });

            Assert.Contains("P341", File.ReadAllText(Path.Combine(tree, "Index", "index.xml")));
        }

        private void RunWizard(Action<TORVATRAWizard> steps)
        {
            TORVATRAWizard wizard = null;
            Exception failure = null;
            ManualResetEvent shown = new ManualResetEvent(false);
            Thread ui = new Thread(() =>
            {
                try
                {
                    wizard = new TORVATRAWizard();
                    TORVATRAWizardPresenter presenter = new TORVATRAWizardPresenter(TORVATRAModel.Instance(), wizard);
                    wizard.Shown += (s, e) => shown.Set();
                    presenter.StartView();
                }
                catch (Exception e)
                {
                    failure = e;
                    shown.Set();
                }
            });
            ui.SetApartmentState(ApartmentState.STA);
            ui.Start();
            Assert.True(shown.WaitOne(20000), "the wizard did not show");
            Assert.True(failure == null, failure?.ToString());
            try
            {
                steps(wizard);
            }
            catch (Exception e)
            {
                failure = e;
            }
            wizard.Invoke(new MethodInvoker(wizard.Dispose));
            ui.Join(5000);
            mService.WaitUntilIdle();
            if (failure != null)
            {
                throw failure;
            }
        }

        private static void WaitForPage(TORVATRAWizard wizard, string pageName)
        {
            WaitFor(() => PageOf(wizard) == pageName, () => "on page " + PageOf(wizard));
        }

        private static string PageOf(TORVATRAWizard wizard)
        {
            return (string)wizard.Invoke(new Func<string>(() => wizard.ActualPage == null ? null : wizard.ActualPage.PageName));
        }

        private static void WaitFor(Func<bool> condition, Func<string> state = null)
        {
            for (int i = 0; i < 300 && !condition(); i++)
            {
                Thread.Sleep(100);
            }
            Assert.True(condition(), state == null ? null : state());
        }

        private static void Click(TORVATRAWizard wizard, string name)
        {
            wizard.Invoke(new MethodInvoker(() => Find<RadioButton>(wizard, name).Checked = true));
        }

        private static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true)[0];
        }
    }
}
