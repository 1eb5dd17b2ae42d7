using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using TORVATRA.Driver.Interface;
using TORVATRA.MVP;
using TORVATRA.TLVModels;
using TORVATRA.Wizard;
using TORVATRA.Wizard.Pages.AddRemove;
using TORVATRA.Wizard.Pages.ImportExport;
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
        public void TheModelReportsTheListingItStartedWithFinished()
        {
            // The wizard lists the installed models at its start; the run ends once that listing has ended.
            RunWizard(wizard => WaitForPage(wizard, "Welcome"));

            Assert.True(TORVATRAModel.Instance().InstallationFinished);
            Assert.True(TORVATRAModel.Instance().UpdateFinished);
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
                On(wizard, wizard.MoveNext);
                WaitForPage(wizard, "IndexModels");
                On(wizard, () => Find<TextBox>(wizard, "mIndexTextBox").Text = tree);
                On(wizard, wizard.MoveNext);
                WaitFor(() => File.Exists(Path.Combine(tree, "Index", "index.xml")));
            });

            Assert.Contains("P341", File.ReadAllText(Path.Combine(tree, "Index", "index.xml")));
        }

        [Fact]
        public void AddsModelsFromALocalFolderThroughTheWizard()
        {
            string tree = mService.IndexedTree("P342");
            RunWizard(wizard =>
            {
                WaitForPage(wizard, "Welcome");
                Click(wizard, "mAddModelsRadioButton");
                On(wizard, wizard.MoveNext);
                WaitForPage(wizard, "AddSelectSource");
                On(wizard, () =>
                {
                    AddSelectSourcePage page = (AddSelectSourcePage)wizard.ActualPage;
                    page.Source = AddSelectSourcePage.SourceTypeEnum.LocalFolder;
                    page.LocalFolderPath = Path.Combine(tree, "Index", "index.xml");
                });
                On(wizard, wizard.MoveNext);
                WaitForPage(wizard, "AddSelectLanguage");
                On(wizard, wizard.MoveNext);
                WaitForPage(wizard, "AddSelectModels");
                On(wizard, () =>
                {
                    AddSelectModelsPage page = (AddSelectModelsPage)wizard.ActualPage;
                    Check(((DMAbstractModel)page.TreeListView.Model).Tree, "P342");
                });
                On(wizard, wizard.MoveNext);
                WaitFor(() => File.Exists(Path.Combine(mService.ModelsFolder, "Courier", "P342", "P342EN.LNG")), () => "on page " + PageOf(wizard));
            });

            // Only the language chosen on the language page (English, the default choice) is installed.
            Assert.False(File.Exists(Path.Combine(mService.ModelsFolder, "Courier", "P342", "P342FR.LNG")));
        }

        [Fact]
        public void RemovesAnInstalledModelThroughTheWizard()
        {
            mService.Install("P344", "en");
            string installed = Path.Combine(mService.ModelsFolder, "Courier", "P344", "P344EN.LNG");
            Assert.True(File.Exists(installed));
            RunWizard(wizard =>
            {
                WaitForPage(wizard, "Welcome");
                Click(wizard, "mRemoveModelsRadioButton");
                On(wizard, wizard.MoveNext);
                WaitForPage(wizard, "RemoveSelectModels");
                On(wizard, () =>
                {
                    RemoveSelectModelsPage page = (RemoveSelectModelsPage)wizard.ActualPage;
                    Check(((DMAbstractModel)page.TreeListView.Model).Tree, "P344");
                });
                On(wizard, wizard.MoveNext);
                WaitFor(() => !File.Exists(installed), () => "on page " + PageOf(wizard));
            });
        }

        [Fact]
        public void ExportsAnInstalledModelThroughTheWizard()
        {
            mService.Install("P345", "en");
            string archive = Path.Combine(mService.Root, Guid.NewGuid().ToString("N") + ".sdma");
            RunWizard(wizard =>
            {
                WaitForPage(wizard, "Welcome");
                Click(wizard, "mExportModelsRadioButton");
                On(wizard, wizard.MoveNext);
                WaitForPage(wizard, "ExportSelectFile");
                On(wizard, () => Find<TextBox>(wizard, "mDMAFilePathTextBox").Text = archive);
                On(wizard, wizard.MoveNext);
                WaitForPage(wizard, "ExportSelectLanguagePage");
                On(wizard, wizard.MoveNext);
                WaitForPage(wizard, "ExportStartCreate");
                On(wizard, () =>
                {
                    ExportStartCreatePage page = (ExportStartCreatePage)wizard.ActualPage;
                    Check(((DMAbstractModel)page.SelectedModels.Model).Tree, "P345");
                });
                On(wizard, wizard.MoveNext);
                WaitFor(() => File.Exists(archive), () => "on page " + PageOf(wizard));
            });
        }

        [Fact]
        public void ImportsAnArchiveThroughTheWizard()
        {
            // An archive of an installed model, which is then removed.
            mService.Install("P346", "en");
            string installed = Path.Combine(mService.ModelsFolder, "Courier", "P346", "P346EN.LNG");
            IType type = mService.Facade.GetLocalModelsList().OfType<IType>().Single(t => t.Name == "P346");
            string archive = Path.Combine(mService.Root, Guid.NewGuid().ToString("N") + ".sdma");
            File.WriteAllText(Path.Combine(mService.DataFolder, "Index", "comment.txt"), string.Empty);
            mService.Succeeds(mService.Facade.ExportDataModels("en-GB", type.ModelFiles, archive, false));
            type.Selected = true;
            mService.Succeeds(mService.Facade.RemoveDataModels("en-GB", type.ModelFiles.ToList(), new List<IModelFile>()));
            Assert.False(File.Exists(installed));

            RunWizard(wizard =>
            {
                ChooseArchiveToImport(wizard, archive);
                // The wizard reads the archive, then offers to install all its models.
                WaitForPage(wizard, "ImportSelectMode");
                On(wizard, wizard.MoveNext);
                WaitForPage(wizard, "ImportStartInfo");
                On(wizard, wizard.MoveNext);
                WaitFor(() => File.Exists(installed), () => "on page " + PageOf(wizard));
            });
        }

        [Fact]
        public void ReportsAnUnreadableArchiveThroughTheWizard()
        {
            // A file named as an archive that is none: the wizard reports it, goes back to the file page and is free
            // again.
            string archive = Path.Combine(mService.Root, Guid.NewGuid().ToString("N") + ".sdma");
            File.WriteAllText(archive, "no archive");
            List<string> dialogs = new List<string>();
            RunWizard(wizard =>
            {
                ChooseArchiveToImport(wizard, archive);
                WaitFor(() => On(wizard, () => dialogs.Any(d => d.Contains("ReadingDMAFile"))));
                WaitForPage(wizard, "ImportSelectFile");
                // The service reports the archive once or twice, the second time after the wizard's own box: the run ends
                // once the service is idle, its reports have come in and no box is open.
                mService.WaitUntilIdle();
                Thread.Sleep(2000);
                WaitFor(() => On(wizard, () => !Application.OpenForms.Cast<Form>().Any(f => f.Modal)));
            }, dialogs);
        }

        /// <summary>
        /// Ticks the tree node of the model, as the user does in a page's model tree.
        /// </summary>
        private static void Check(IEnumerable<TreeElement> nodes, string name)
        {
            foreach (TreeElement node in nodes)
            {
                if (node.Name == name)
                {
                    node.IsSelected = CheckState.Checked;
                }
                else if (node.Children != null)
                {
                    Check(node.Children, name);
                }
            }
        }

        /// <summary>
        /// The one thread the wizards of all tests run on: Mono's Windows Forms posts the background workers' ends
        /// to the first thread that ran a window, so every wizard runs there, one after the other.
        /// </summary>
        private static readonly BlockingCollection<Action> UiJobs = StartUiThread();

        private static BlockingCollection<Action> StartUiThread()
        {
            BlockingCollection<Action> jobs = new BlockingCollection<Action>();
            Thread ui = new Thread(() =>
            {
                foreach (Action job in jobs.GetConsumingEnumerable())
                {
                    job();
                }
            }) { IsBackground = true };
            ui.SetApartmentState(ApartmentState.STA);
            ui.Start();
            return jobs;
        }

        /// <summary>
        /// Runs the wizard through the steps; given a list, the message boxes shown are gathered there instead of
        /// failing the run.
        /// </summary>
        private void RunWizard(Action<TORVATRAWizard> steps, List<string> dialogsShown = null)
        {
            TORVATRAWizard wizard = null;
            TORVATRAWizardPresenter presenter = null;
            Exception failure = null;
            List<string> dialogs = dialogsShown ?? new List<string>();
            ManualResetEvent shown = new ManualResetEvent(false);
            ManualResetEvent ended = new ManualResetEvent(false);
            UiJobs.Add(() =>
            {
                // A message box the wizard opens is read and closed, so no run waits on it.
                using (System.Windows.Forms.Timer closer = new System.Windows.Forms.Timer { Interval = 200 })
                {
                    closer.Tick += (s, e) =>
                    {
                        foreach (Form dialog in Application.OpenForms.Cast<Form>().Where(f => f != wizard && f.Modal).ToList())
                        {
                            dialogs.Add(TextOf(dialog));
                            dialog.Close();
                        }
                    };
                    closer.Start();
                    try
                    {
                        // Each run starts with the program's model and operations afresh, as a new start of the program does.
                        typeof(TORVATRAModel).GetField("mInstance", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, null);
                        typeof(TORVATRAOperations).GetField("mInstance", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, null);
                        wizard = new TORVATRAWizard();
                        presenter = new TORVATRAWizardPresenter(TORVATRAModel.Instance(), wizard);
                        wizard.Shown += (s, e) => shown.Set();
                        presenter.StartView();
                    }
                    catch (Exception e)
                    {
                        failure = e;
                        shown.Set();
                    }
                }
                ended.Set();
            });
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
            // The user closes the wizard once it has ended its work (it lists the installed models again after each
            // change); closed earlier, Mono's message loop would no longer end the list it is waiting for.
            try
            {
                for (int i = 0; i < 300 && On(wizard, () => presenter.IsWorking); i++)
                {
                    Thread.Sleep(100);
                }
            }
            catch (Exception e)
            {
                failure = failure ?? e;
            }
            wizard.BeginInvoke(new MethodInvoker(wizard.Dispose));
            if (!ended.WaitOne(5000))
            {
                failure = failure ?? new Exception("the wizard did not close");
            }
            mService.WaitUntilIdle();
            if (failure != null)
            {
                throw new Exception("dialogs shown: " + string.Join(" | ", dialogs), failure);
            }
            // The jobs run without a message box (the wizard shows one for each error).
            if (dialogsShown == null)
            {
                Assert.Empty(dialogs);
            }
        }

        /// <summary>
        /// Runs the step on the wizard's thread, waiting for it a bounded time.
        /// </summary>
        /// <summary>From the welcome page, Import with the archive given, up to the page after the file page.</summary>
        private static void ChooseArchiveToImport(TORVATRAWizard wizard, string archive)
        {
            WaitForPage(wizard, "Welcome");
            Click(wizard, "mImportModelsRadioButton");
            On(wizard, wizard.MoveNext);
            WaitForPage(wizard, "ImportSelectFile");
            On(wizard, () => ((ImportSelectFilePage)wizard.ActualPage).DMAFilePath = archive);
            On(wizard, wizard.MoveNext);
        }

        private static void On(TORVATRAWizard wizard, Action step)
        {
            On(wizard, () =>
            {
                step();
                return true;
            });
        }

        private static T On<T>(TORVATRAWizard wizard, Func<T> step)
        {
            IAsyncResult call = wizard.BeginInvoke(step);
            Assert.True(call.AsyncWaitHandle.WaitOne(30000), "the wizard does not answer");
            return (T)wizard.EndInvoke(call);
        }

        private static string TextOf(Control control)
        {
            return control.Text + " " + string.Join(" ", control.Controls.Cast<Control>().Select(TextOf));
        }

        private static void WaitForPage(TORVATRAWizard wizard, string pageName)
        {
            WaitFor(() => PageOf(wizard) == pageName, () => "on page " + PageOf(wizard));
        }

        private static string PageOf(TORVATRAWizard wizard)
        {
            return On(wizard, () => wizard.ActualPage == null ? null : wizard.ActualPage.PageName);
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
            On(wizard, () => Find<RadioButton>(wizard, name).Checked = true);
        }

        private static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true)[0];
        }
    }
}
