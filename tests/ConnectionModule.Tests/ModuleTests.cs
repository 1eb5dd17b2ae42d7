using System.Reflection;
using System.Windows.Forms;
using Studio.Data.Facade.Connection;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.Infrastructure;
using Studio.View.Controls;
using Studio.View.Library.Classes;
using Studio.View.Module.Connection.ConnectionWizard2;
using Studio.View.Module.General.NodeHelper;
using Xunit;

namespace ConnectionModule.Tests
{
    public class ModuleTests
    {
        [Fact]
        public void ConnectionModule_InstallAddsTheConnectionNodeHelpers_AndSetDefaultMovesTheDefault()
        {
            TestEnvironment.Init();
            var general = new Studio.View.Module.General.ViewModule();
            var module = new Studio.View.Module.Connection.ConnectionModule();
            var device = new DataDevice(null) { ModelId = "P141" };
            var port = new DataDevicePort(-1, 3, true, device);
            device.Elements.Add(port);
            var folder = new DataConnectionFolder(port);
            port.Elements.Add(folder);
            var first = new DataSerialConnection(-1, "First", string.Empty, folder) { IsDefault = true };
            var second = new DataEthernetConnection(-1, "Second", string.Empty, folder);
            folder.Elements.Add(first);
            folder.Elements.Add(second);
            try
            {
                ViewModulesCollection.Instance.Add(general);
                Assert.True(general.Install());
                int helpers = general.NodeHelpers.Count;

                Assert.True(module.Install());
                Assert.Equal(helpers + 8, general.NodeHelpers.Count);
                Assert.True(general.NodeHelpers.Contains(typeof(DataEthernetConnection).ToString()));
                Assert.True(general.NodeHelpers.Contains(typeof(DataSFTPExtPlatformConnection).ToString()));

                TestEnvironment.Facade.SelectedElement = new GenericElementProxy<DataEthernetConnection>(second);
                TestEnvironment.Container.DefaultChanges.Clear();
                CommandManager.GetCommand("NodeSetDefaultConnection").Execute();

                Assert.Single(TestEnvironment.Container.DefaultChanges);
                Assert.Same(first, TestEnvironment.Container.DefaultChanges[0].Key);
                Assert.Same(second, TestEnvironment.Container.DefaultChanges[0].Value);

            }
            finally
            {
                TestEnvironment.Facade.SelectedElement = null;
                module.Uninstall();
                general.Uninstall();
                ViewModulesCollection.Instance.Remove(general);
            }
        }

        [Fact]
        public void ConnectionModule_AModemConnectionAddedThroughTheWizardToAnEmptyFolderIsTheDefault()
        {
            TestEnvironment.Init();
            var general = new Studio.View.Module.General.ViewModule();
            var module = new Studio.View.Module.Connection.ConnectionModule();
            var device = new DataDevice(null) { ModelId = "P141" };
            var port = new DataDevicePort(-1, 3, true, device);
            device.Elements.Add(port);
            try
            {
                ViewModulesCollection.Instance.Add(general);
                Assert.True(general.Install());
                Assert.True(module.Install());
                foreach (PortTypeEnum portType in new[] { PortTypeEnum.Modem, PortTypeEnum.S30Modem })
                {
                    var folder = new DataConnectionFolder(port);
                    var modem = new ConnectionParameters { ProtocolType = folder.ProtocolType, DeviceType = device.DeviceType, PortType = (int)portType };
                    TestEnvironment.Connections.DefaultConnections.Add(modem);
                    TestEnvironment.Facade.SelectedElement = new GenericElementProxy<DataConnectionFolder>(folder);
                    TestEnvironment.Container.Inserted.Clear();
                    bool shown = TestEnvironment.WithModal<ConnectionWizardDialog2>(form =>
                    {
                        typeof(Control).GetMethod("OnMouseClick", BindingFlags.Instance | BindingFlags.NonPublic)
                            .Invoke(TestEnvironment.Find<CCLinkControl>(form, "mLCPort1"), new object[] { new MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0) });
                        TestEnvironment.Find<TextBox>(form, "mTextBoxName").Text = "Dial-up";
                        form.ButtonFinish.PerformClick();
                    }, () => CommandManager.GetCommand("NodeAddConnection").Execute());
                    TestEnvironment.Connections.DefaultConnections.Remove(modem);

                    Assert.True(shown);
                    var added = Assert.IsAssignableFrom<DataModemConnection>(Assert.Single(TestEnvironment.Container.Inserted));
                    Assert.Equal(portType, added.PortType);
                    Assert.True(added.IsDefault);
                }
            }
            finally
            {
                TestEnvironment.Facade.SelectedElement = null;
                module.Uninstall();
                general.Uninstall();
                ViewModulesCollection.Instance.Remove(general);
            }
        }
    }
}
