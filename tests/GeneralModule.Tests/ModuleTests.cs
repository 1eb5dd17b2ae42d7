using System;
using System.Linq;
using System.Windows.Forms;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.View.Module.General.Dialogs;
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
        public void AddSubstation_DialogRefusesAUsedNameAndInsertsTheNewSubstation()
        {
            TestEnvironment.Init();
            var module = new Studio.View.Module.General.ViewModule();
            DataStorage storage = new DataStorage("System", string.Empty, TestEnvironment.EventLogFolder, null);
            storage.Elements.Add(new DataSubStation(-1, "S1", string.Empty, storage));
            bool usedNameRefused = false;
            bool dialogSeen = false;
            try
            {
                Assert.True(module.Install());
                TestEnvironment.Facade.SelectedElement = TestEnvironment.Facade.CreateProxy(storage);
                TestEnvironment.Container.Inserted.Clear();

                using (Timer timer = new Timer { Interval = 200 })
                {
                    int ticks = 0;
                    timer.Tick += (s, e) =>
                    {
                        ElementMaintainDialog dialog = Application.OpenForms.OfType<ElementMaintainDialog>().FirstOrDefault();
                        if (dialog == null)
                        {
                            if (++ticks > 50)
                                timer.Stop();
                            return;
                        }
                        timer.Stop();
                        dialogSeen = true;
                        try
                        {
                            Button ok = (Button)dialog.AcceptButton;
                            dialog.ElementName = "S1";
                            usedNameRefused = !ok.Enabled;
                            dialog.ElementName = "S2";
                            ok.PerformClick();
                        }
                        finally
                        {
                            if (dialog.Visible)
                                dialog.Close();
                        }
                    };
                    timer.Start();
                    CommandManager.GetCommand("NodeAddSubstation").Execute();
                }

                Assert.True(dialogSeen);
                Assert.True(usedNameRefused);
                var inserted = TestEnvironment.Container.Inserted.Single();
                Assert.Equal("S2", ((DataSubStation)inserted.Key).Name);
                Assert.Same(storage, inserted.Value);
            }
            finally
            {
                TestEnvironment.Facade.SelectedElement = null;
                module.Uninstall();
            }
        }
    }
}
