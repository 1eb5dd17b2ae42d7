using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Studio.Data.Facade.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.Infrastructure;
using Studio.View.Controls;
using Studio.View.Controls.Dialog;
using Studio.View.Module.Connection;
using Studio.View.Module.Connection.ConnectionWizard2;
using Xunit;

namespace StudioModules.Tests
{
    /// <summary>
    /// 112: the connections of a device in a created system, through the connection module's
    /// command handlers; the wizard offers the default connections shipped beside the program.
    /// </summary>
    public class ConnectionJobsTests : IDisposable
    {
        private readonly SystemFixture mSystem = new SystemFixture();
        private readonly ConnectionModule mModule = new ConnectionModule();
        private readonly DataConnectionFolder mFolder;

        public ConnectionJobsTests()
        {
            mModule.Install();
            DataSubStation s1 = mSystem.AddSubstation("S1");
            DataDevice device = new DataDevice(-1, (int)ProtocolTypeEnum.IEC103, "Relay 1", string.Empty, "P132", "601", "601",
                string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, s1);
            mSystem.Container.Insert(device, s1);
            DataDevicePort port = new DataDevicePort(-1, device.ProtocolType, true, device);
            mSystem.Container.Insert(port, device);
            // as the add-device worker gives a new port its folders
            TestEnvironment.Facade.AnalyzeDeviceFeatures(device, port);
            mFolder = port.Elements.OfType<DataConnectionFolder>().Single();
        }

        public void Dispose()
        {
            TestEnvironment.Facade.SelectedElement = null;
            mModule.Uninstall();
            mSystem.Dispose();
        }

        private T Connection<T>(string name) where T : DataConnection
        {
            return mFolder.Elements.OfType<T>().Single(c => c.Name == name);
        }

        [Fact]
        public void AddWithTheWizard_EditSetDefaultAndDelete_AreKeptInTheSystem()
        {
            mSystem.Select(mFolder);
            Exception failure = null;
            bool shown = false;
            ModalDialogs.WithModalAnswer(form =>
            {
                try
                {
                shown = true;
                ConnectionWizardDialog2 wizard = form as ConnectionWizardDialog2;
                if (wizard != null && !wizard.ButtonFinish.Visible)
                {
                    // the Ethernet link among the shipped default connections of an IEC 103 Px30
                    CCLinkControl link = form.Controls.Find("mLCPort3", true).OfType<CCLinkControl>().Single();
                    Assert.Equal(TestEnvironment.Connections.GetPortTitle((int)PortTypeEnum.Ethernet), link.Title);
                    typeof(Control).GetMethod("OnMouseClick", BindingFlags.Instance | BindingFlags.NonPublic)
                        .Invoke(link, new object[] { new MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0) });
                    TestEnvironment.Find<TextBox>(form, "mTextBoxName").Text = "Station LAN";
                    wizard.ButtonFinish.PerformClick();
                }
                DialogConnections edit = form as DialogConnections;
                if (edit != null)
                {
                    // the editor the wizard opens on the new connection
                    Assert.Equal("127.0.0.1", edit.IPAddress);
                    edit.IPAddress = "127.0.0.2";
                    TestEnvironment.Find<Button>(form, "buttonOK").PerformClick();
                }
                }
                catch (Exception ex)
                {
                    failure = failure ?? ex;
                }
            }, () => CommandManager.GetCommand("NodeAddConnection").Execute());
            Assert.True(shown);
            Assert.Null(failure);
            DataEthernetConnection lan = Connection<DataEthernetConnection>("Station LAN");
            Assert.True(lan.IsDefault);
            Assert.Equal("127.0.0.2", lan.EthernetAddress);

            // a second one from a predefined set, as its menu item hands it over
            var predefined = new ConnectionParameters { Name = "Front COM", PortType = (int)PortTypeEnum.Serial, ProtocolType = (int)ProtocolTypeEnum.IEC103, BaudRate = 9600 };
            mSystem.Select(mFolder);
            CommandManager.GetCommand("NodeAddConnectionPredef").Execute(new ToolStripMenuItem { Tag = predefined }, EventArgs.Empty);
            DataSerialConnection com = Connection<DataSerialConnection>("Front COM");
            Assert.Equal(9600, com.BaudRate);
            Assert.False(com.IsDefault);

            mSystem.Select(com);
            CommandManager.GetCommand("NodeSetDefaultConnection").Execute();
            Assert.True(com.IsDefault);
            Assert.False(lan.IsDefault);

            mSystem.Select(lan);
            ModalDialogs.WithModalAnswer(form =>
            {
                Button yes = form is ProgressDialog ? TestEnvironment.Find<Button>(form, "mButtonYes") : null;
                if (yes != null && yes.Visible)
                    yes.PerformClick();
            }, () => CommandManager.GetCommand("ConnectionNodeDelete").Execute());

            mSystem.Reopen();
            DataConnectionFolder folder = mSystem.Find("S1/Relay 1").GetAllChildrenByType<DataConnectionFolder>().Single();
            DataSerialConnection kept = folder.Elements.OfType<DataSerialConnection>().Single();
            Assert.Equal(new object[] { "Front COM", true, 9600 }, new object[] { kept.Name, kept.IsDefault, kept.BaudRate });
            Assert.Empty(folder.Elements.OfType<DataEthernetConnection>());
        }

        [Fact]
        public void Exit_WithALoggedOnDevice_ListsItInTheCloseConnectionsPrompt_AndCancelKeepsTheProgramOpen()
        {
            DataDevice device = mFolder.GetFirstParentByType<DataDevice>();
            var proxy = (Studio.Data.Library.Device.IDeviceProxy)TestEnvironment.Facade.CreateProxy(device);
            // as the security module records a device whose password exchange succeeded
            TestEnvironment.Devices.LogOnDeviceList.Add(proxy);
            proxy.IsLogOn = true;
            try
            {
                int listed = -1;
                ModalDialogs.WithModalAnswer(form =>
                {
                    if (!(form is Studio.View.Module.Security.Dialogs.CloseConnectionDialog))
                        return;
                    listed = form.Controls.Find("mFlowPanel", true).Single().Controls.Count;
                    TestEnvironment.Find<Button>(form, "mCancelButton").PerformClick();
                }, () => Assert.True(TestEnvironment.Controller.Close()));
                Assert.Equal(1, listed);
                Assert.False(TestEnvironment.Controller.Closing);
            }
            finally
            {
                TestEnvironment.Devices.LogOnDeviceList.Clear();
            }
        }
    }
}
