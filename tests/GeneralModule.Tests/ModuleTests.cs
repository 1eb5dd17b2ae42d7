using System;
using System.Linq;
using System.Windows.Forms;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.View.Controls.Dialog;
using Studio.View.Module.General.NodeHelper;
using Xunit;

namespace GeneralModule.Tests
{
    public class ModuleTests
    {
        [Fact]
        public void GeneralModule_InstallsItsNodeHelpersAndWiresTheirMenusToTheDeviceCommands()
        {
            TestEnvironment.Init();
            var module = new Studio.View.Module.General.ViewModule();
            int addDeviceClicks = 0;
            EventHandler<CommandEventArgs> counter = (s, e) => addDeviceClicks++;
            try
            {
                Assert.True(module.Install());
                Assert.True(TestEnvironment.Container.HasElementExistsHandler);
                Assert.Equal(16, module.NodeHelpers.Count);
                Assert.True(module.NodeHelpers.Contains(typeof(DataStorage).ToString()));

                INodeHelper substation = module.NodeHelpers[typeof(DataSubStation).ToString()];
                CommandManager.GetCommand("NodeAddDevice").Action += counter;
                substation.NodeContextMenu.Items.Find("mAddDeviceTSMI", true).Single().PerformClick();
                Assert.Equal(1, addDeviceClicks);
            }
            finally
            {
                CommandManager.GetCommand("NodeAddDevice").Action -= counter;
                module.Uninstall();
            }
        }

        [Fact]
        public void DeviceModule_InstallRegistersItsHandlers_SetDefaultPortMovesTheDefault()
        {
            TestEnvironment.Init();
            var module = new Studio.View.Module.Device.DeviceModule();
            DataDevice device = new DataDevice(null);
            DataDevicePort first = new DataDevicePort(-1, 3, true, device);
            DataDevicePort second = new DataDevicePort(-1, 3, false, device);
            device.Elements.Add(first);
            device.Elements.Add(second);
            try
            {
                Assert.True(module.Install());
                TestEnvironment.Facade.SelectedElement = new GenericElementProxy<DataDevicePort>(second);
                TestEnvironment.Container.DefaultChanges.Clear();

                CommandManager.GetCommand("NodeSetDefaultPort").Execute();

                Assert.Single(TestEnvironment.Container.DefaultChanges);
                Assert.Same(first, TestEnvironment.Container.DefaultChanges[0].Key);
                Assert.Same(second, TestEnvironment.Container.DefaultChanges[0].Value);
            }
            finally
            {
                TestEnvironment.Facade.SelectedElement = null;
                module.Uninstall();
            }
        }

        [Fact]
        public void PropagateTemplateFiles_MergesTheTemplatesDefaultSettingsIntoEachBoundDevice()
        {
            TestEnvironment.Init();
            var module = new Studio.View.Module.Device.DeviceModule();
            DataStorage storage = new DataStorage("System", string.Empty, TestEnvironment.EventLogFolder, null);
            DataSubStation substation = new DataSubStation(-1, "S1", string.Empty, storage);
            storage.Elements.Add(substation);
            DataVoltageLevel level = new DataVoltageLevel(-1, "V1", string.Empty, substation);
            substation.Elements.Add(level);
            DataBay bay = new DataBay(-1, "B1", string.Empty, level);
            level.Elements.Add(bay);
            Func<string, bool, string, DataDevice> addDevice = (name, isTemplate, idTemplate) =>
            {
                DataDevice device = new DataDevice(bay) { Name = name, ModelId = "P141", IsTemplate = isTemplate, IdTemplate = idTemplate };
                bay.Elements.Add(device);
                DataDevicePort port = new DataDevicePort(-1, 3, true, device);
                device.Elements.Add(port);
                DataFileFolder folder = new DataFileFolder(-1, (int)FileFolderEnum.Settings, "Settings", "Settings", string.Empty, "*.set", port);
                port.Elements.Add(folder);
                DataFile file = new DataFile(name + ".set", folder) { IsDefault = true };
                folder.Elements.Add(file);
                TestEnvironment.Facade.Proxies.Add(new GenericElementProxy<DataFile>(file));
                return device;
            };
            DataDevice template = addDevice("T", true, "T-1");
            addDevice("Bound", false, "T-1");
            addDevice("Other", false, "U-2");
            string[] messages = null;
            try
            {
                Assert.True(module.Install());
                TestEnvironment.Facade.SelectedElement = new GenericElementProxy<DataDevice>(template);
                messages = ProgressMessages("PropagateTemplateFiles");

                // one merge, the template's file into the bound device's (the files have no editor here)
                Assert.NotNull(messages);
                Assert.Equal(new[] { "T.set > Bound" }, messages.Where(m => m.Contains(" > ")).ToArray());
            }
            finally
            {
                TestEnvironment.Facade.SelectedElement = null;
                TestEnvironment.Facade.Proxies.Clear();
                module.Uninstall();
            }
        }
    
        [Fact]
        public void DeviceControl2_WithoutAConnectionAsksForOne_AndOpensNoSupervision()
        {
            TestEnvironment.Init();
            var module = new Studio.View.Module.Device.DeviceModule();
            DataDevice device = new DataDevice(null) { Name = "D1" };
            device.Elements.Add(new DataDevicePort(-1, 3, true, device));
            bool supervisionShown = false;
            // a supervision dialog would be closed at once, so the test never waits on it
            EventHandler shown = (s, e) =>
            {
                foreach (Form dialog in Application.OpenForms.OfType<Studio.View.Module.Device.DeviceControlDialog>().ToList())
                {
                    supervisionShown = true;
                    dialog.Close();
                }
            };
            try
            {
                Assert.True(module.Install());
                TestEnvironment.Facade.SelectedElement = new GenericElementProxy<DataDevice>(device);
                Application.Idle += shown;
                string[] messages = ProgressMessages("DeviceControl2");

                Assert.Contains(Melrovex.Globalization.LanguageResources.GetString("PleaseDefineConnection"), messages);
                Assert.False(supervisionShown);
            }
            finally
            {
                Application.Idle -= shown;
                TestEnvironment.Facade.SelectedElement = null;
                module.Uninstall();
            }
        }

        [Fact]
        public void DeviceControlDialog_ListsTheDevicePropertiesRunsTheChosenCommandAndClosesTheSession()
        {
            TestEnvironment.Init();
            var control = new RecordingCommandControl();
            using (var dialog = new Studio.View.Module.Device.DeviceControlDialog("D1", control))
            {
                dialog.Show();
                var properties = (ListView)dialog.Controls.Find("mPropertiesListView", true)[0];
                Assert.Equal("P141", properties.Items.Cast<ListViewItem>().Single(i => i.Text == "Model").SubItems[1].Text);

                ((ListBox)dialog.Controls.Find("mCommandsListBox", true)[0]).SelectedIndex = 1;
                ((Button)dialog.Controls.Find("mExecuteButton", true)[0]).PerformClick();
                Assert.Equal(new[] { 1 }, control.Executed.ToArray());

                dialog.Close();
                Assert.True(control.Closed);
            }
        }

        [Fact]
        public void PrintableTree_AChildTallerThanThePage_PrintsItsRestOnTheNextPage()
        {
            using (var page = new System.Drawing.Bitmap(300, 100))
            using (var graphics = System.Drawing.Graphics.FromImage(page))
            {
                Melrovex.Print.Utills.PrintContext.GraphicsProxy = new Melrovex.Print.Utills.GraphicsProxy(graphics);
                Melrovex.Print.Utills.PrintContext.PageSettings = new System.Drawing.Printing.PageSettings();
                var tree = new Studio.View.Module.General.TLV.Printing.PrintableTLVControl();
                var image = new Melrovex.Print.Components.PrintableImage(new System.Drawing.Bitmap(50, 150));
                tree.Nodes.Add(new Studio.View.Module.General.TLV.Printing.PrintableTLVElement(image));
                // the print library's own tree, which the document modules print with
                var libraryTree = new Melrovex.Print.Components.PrintableTreeView();
                var libraryImage = new Melrovex.Print.Components.PrintableImage(new System.Drawing.Bitmap(50, 150));
                libraryTree.Nodes.Add(new Melrovex.Print.Components.PrintableTreeNode(libraryImage));

                foreach (var printed in new[] { new { Tree = (Melrovex.Print.Components.IPrintComponent)tree, Image = image }, new { Tree = (Melrovex.Print.Components.IPrintComponent)libraryTree, Image = libraryImage } })
                {
                    printed.Tree.Render(new System.Drawing.Size(300, 100));
                    Assert.Equal(Melrovex.Print.Components.ComponentPrintState.PrintingInProgress, printed.Image.State);
                    printed.Tree.Render(new System.Drawing.Size(300, 100));
                    Assert.Equal(Melrovex.Print.Components.ComponentPrintState.Printed, printed.Image.State);
                }
                Melrovex.Print.Utills.PrintContext.Clear();
            }
        }

        /// <summary>A device's command control as a driver loads it: properties and two commands.</summary>
        private class RecordingCommandControl : Studio.Data.Library.Device.Command.AbstractCommandControl
        {
            public readonly System.Collections.Generic.List<int> Executed = new System.Collections.Generic.List<int>();
            public bool Closed;

            private class Command : Studio.Data.Library.Device.Command.ICommand
            {
                private readonly RecordingCommandControl mOwner;
                public Command(RecordingCommandControl owner, string name) { mOwner = owner; Name = name; }
                public string Name { get; }
                public bool Execute(int commandId) { mOwner.Executed.Add(commandId); return true; }
            }

            public RecordingCommandControl() : base(null)
            {
                Properties["Model"] = "P141";
                Commands.Add(new Command(this, "Reset LEDs"));
                Commands.Add(new Command(this, "Reset trip"));
            }

            public override bool Close() { Closed = true; return true; }
            public override bool DetermineCSPasswordMaxLength(ref int passwordLength) => false;
            public override bool DetermineCSUsernameMaxLength(ref int usernameLength) => false;
            public override bool ExtractCSAvailableUsernames(System.Collections.Generic.List<string> availableUsernames) => false;
            public override bool ExtractCSVersion(ref int csVersion) => false;
            public override bool DetermineCSSATSupported(ref bool isSATSupported) => false;
            public override bool ExtractCSCurrentlyLoggedInUsername(ref string username, bool defaultPasswordAllowed) => false;
            public override bool Load() => true;
            protected override bool LoadProperties() => true;
            protected override bool LoadGroups() => true;
            public override bool LoadCommands() => true;
            public override bool LoadSclCommands() => true;
            public override bool LoadBreakers() => true;
            public override bool LoadPorts() => true;
            public override bool RefreshBreakers() => true;
            public override bool LoadControlInputsCommands() => true;
            public override Studio.Data.Library.Device.Command.OnlineOperations OnlineActiveFeatures => Studio.Data.Library.Device.Command.OnlineOperations.Commands;
            public override Studio.Data.Library.Device.Command.OnlineOperations OnlineInactiveFeatures => Studio.Data.Library.Device.Command.OnlineOperations.Nothing;
            public override string GetReasonOfOnlineInactiveFeatures(Studio.Data.Library.Device.Command.OnlineOperations operation) => string.Empty;
        }

        /// <summary>
        /// Runs the command, whose progress dialog a timer on this thread closes once the work has
        /// ended (the progress bar goes) or after ten seconds; returns the dialog's messages.
        /// </summary>
        private static string[] ProgressMessages(string command)
        {
            string[] messages = null;
            using (Timer timer = new Timer { Interval = 200 })
            {
                int ticks = 0;
                timer.Tick += (s, e) =>
                {
                    ProgressDialog dialog = Application.OpenForms.OfType<ProgressDialog>().FirstOrDefault(f => f.Visible);
                    if (dialog != null && (!dialog.Controls.Find("mProgressBar", true)[0].Visible || ++ticks > 50))
                    {
                        timer.Stop();
                        DataGridView history = (DataGridView)dialog.Controls.Find("mHistoryDataGridView", true)[0];
                        messages = history.Rows.Cast<DataGridViewRow>().Select(r => Convert.ToString(r.Cells[1].Value)).ToArray();
                        dialog.Close();
                    }
                    else if (dialog == null && ++ticks > 50)
                        timer.Stop();
                };
                timer.Start();
                CommandManager.GetCommand(command).Execute();
            }
            return messages;
        }
    }
}
