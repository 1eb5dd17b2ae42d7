using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using Melrovex.Common;
using TORVATRA.MVP;
using TORVATRA.TLV.ExtendedControls;
using TORVATRA.TLVModels;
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
        }

        [Fact]
        public void IndexesAFolderThroughTheWizard()
        {
            string tree = Path.Combine(mService.Root, Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(tree, "Courier", "P241"));
            File.WriteAllText(Path.Combine(tree, "Courier", "P241", "P241EN.LNG"), "Model: P241\nLanguage: English\n\nmenu text");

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

            Assert.Contains("P241", File.ReadAllText(Path.Combine(tree, "Index", "index.xml")));
        }

        [Fact]
        public void AddsAModelOfTheChosenLanguageThroughTheWizard()
        {
            string tree = Path.Combine(mService.Root, Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(tree, "Courier", "P247"));
            File.WriteAllText(Path.Combine(tree, "Courier", "P247", "P247EN.LNG"), "Model: P247\nLanguage: English\n\nmenu text");
            File.WriteAllText(Path.Combine(tree, "Courier", "P247", "P247FR.LNG"), "Model: P247\nLanguage: French\n\ntexte");
            Assert.Equal(OperationState.FinishedWithSuccess, mService.Wait(mService.Facade.IndexRemoteDataModels("en-GB", tree)));
            string installed = Path.Combine(mService.ModelsFolder, "Courier", "P247", "P247{0}.LNG");

            RunWizard(wizard =>
            {
                WaitForPage(wizard, "Welcome");
                Click(wizard, "mAddModelsRadioButton");
                wizard.Invoke(new MethodInvoker(wizard.MoveNext));
                WaitForPage(wizard, "AddSelectSource");
                Click(wizard, "mLocalFolderRadioButton");
                wizard.Invoke(new MethodInvoker(() => Find<TextBox>(wizard, "mLocalFolderPathTextBox").Text = Path.Combine(tree, "Index", "index.xml")));
                wizard.Invoke(new MethodInvoker(wizard.MoveNext));
                // The source is listed, then its languages are offered.
                WaitFor(() => PageOf(wizard) == "AddSelectLanguage", () => (string)wizard.Invoke(new Func<string>(() =>
                {
                    string text = "";
                    foreach (Form f in Application.OpenForms) { if (f is TORVATRAWizard) continue; text += "[" + f.Text + "]"; Stack<Control> st = new Stack<Control>(); st.Push(f); while (st.Count > 0) { Control c = st.Pop(); if (!string.IsNullOrEmpty(c.Text)) text += c.Text + ";"; foreach (Control d in c.Controls) st.Push(d); } }
                    return text;
                })));
                wizard.Invoke(new MethodInvoker(() =>
                {
                    foreach (ListViewItem item in Find<ListView>(wizard, "mLangageListView").Items)
                    {
                        item.Checked = item.SubItems[1].Text.Contains("en");
                    }
                }));
                wizard.Invoke(new MethodInvoker(wizard.MoveNext));
                WaitForPage(wizard, "AddSelectModels");
                wizard.Invoke(new MethodInvoker(() =>
                {
                    DMAbstractModel model = (DMAbstractModel)Find<ExtendedTreeListView>(wizard, "mModelsTreelistView").Model;
                    Find(model.Tree, "P247").IsSelected = CheckState.Checked;
                }));
                wizard.Invoke(new MethodInvoker(wizard.MoveNext));
                WaitFor(() => File.Exists(string.Format(installed, "EN")), () => PageOf(wizard));
            });

            Assert.False(File.Exists(string.Format(installed, "FR")));
        }

        private static TreeElement Find(IEnumerable<TreeElement> nodes, string typeName)
        {
            foreach (TreeElement node in nodes)
            {
                if (node.Types != null && node.Types.Exists(t => t.Name == typeName))
                {
                    return node;
                }
                TreeElement found = node.Children == null ? null : Find(node.Children, typeName);
                if (found != null)
                {
                    return found;
                }
            }
            return null;
        }

        private static void RunWizard(Action<TORVATRAWizard> steps)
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
