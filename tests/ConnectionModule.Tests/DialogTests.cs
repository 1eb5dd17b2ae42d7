using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;
using Studio.Data.Facade.Connection;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.View.Controls;
using Studio.View.Module.Connection;
using Studio.View.Module.Connection.ConnectionWizard2;
using Xunit;

namespace ConnectionModule.Tests
{
    /// <summary>
    /// The connection dialogs: editing a connection, and the new connection wizard.
    /// </summary>
    public class DialogTests
    {
        [Fact]
        public void DialogConnections_ShowsTheEthernetConnection_AndWritesTheEditedAddressBack()
        {
            TestEnvironment.Init();
            var folder = new DataConnectionFolder(null);
            var connection = new DataEthernetConnection(-1, "Link", string.Empty, folder);
            connection.EthernetAddress = "127.0.0.1";
            connection.PortType = PortTypeEnum.Ethernet;
            folder.Elements.Add(connection);
            var parameters = new ConnectionParameters { PortType = (int)PortTypeEnum.Ethernet };

            string shownAddress = null;
            using (var dialog = new DialogConnections(parameters, 0, 0, false, connection))
            {
                DialogResult result = DialogResult.None;
                bool shown = TestEnvironment.WithModal<DialogConnections>(form =>
                {
                    shownAddress = form.IPAddress;
                    form.IPAddress = "127.0.0.2";
                    TestEnvironment.Find<Button>(form, "buttonOK").PerformClick();
                }, () => result = dialog.ShowDialog());

                Assert.True(shown);
                Assert.Equal(DialogResult.OK, result);
                dialog.GetConnection(connection);
            }

            Assert.Equal("127.0.0.1", shownAddress);
            Assert.Equal("127.0.0.2", connection.EthernetAddress);
        }

        [Fact]
        public void DialogConnections_SerialConnectionWithRTSAndRTSOnSend_KeepsBothWhenSavedBack()
        {
            TestEnvironment.Init();
            var folder = new DataConnectionFolder(null);
            var connection = new DataSerialConnection(-1, "Link", string.Empty, folder);
            connection.PortType = PortTypeEnum.Serial;
            connection.BaudRate = 9600;
            connection.ActivateRTS = true;
            connection.ActivateRTSOnSend = true;
            folder.Elements.Add(connection);
            var parameters = new ConnectionParameters { PortType = (int)PortTypeEnum.Serial };

            using (var dialog = new DialogConnections(parameters, 0, 0, false, connection))
            {
                DialogResult result = DialogResult.None;
                bool shown = TestEnvironment.WithModal<DialogConnections>(form =>
                    TestEnvironment.Find<Button>(form, "buttonOK").PerformClick(), () => result = dialog.ShowDialog());

                Assert.True(shown);
                Assert.Equal(DialogResult.OK, result);
                dialog.GetConnection(connection);
            }

            Assert.True(connection.ActivateRTS);
            Assert.True(connection.ActivateRTSOnSend);
        }

        [Fact]
        public void ConnectionWizard_ChosenPortTypeAndNameMakeTheNewConnection()
        {
            TestEnvironment.Init();
            var serial = new ConnectionParameters { PortType = (int)PortTypeEnum.Serial, BaudRate = 9600 };
            var ethernet = new ConnectionParameters { PortType = (int)PortTypeEnum.Ethernet, IPAddress = "127.0.0.1", DeviceAddress = 7 };

            using (var wizard = new ConnectionWizardDialog2(new List<ConnectionParameters> { serial, ethernet },
                new List<string> { "Serial", "Ethernet" }, new List<string> { "SerialDescription", "EthernetDescription" },
                TestEnvironment.Connections))
            {
                DialogResult result = DialogResult.None;
                bool shown = TestEnvironment.WithModal<ConnectionWizardDialog2>(form =>
                {
                    // the second port type link, as a click would choose it
                    CCLinkControl link = TestEnvironment.Find<CCLinkControl>(form, "mLCPort2");
                    typeof(Control).GetMethod("OnMouseClick", BindingFlags.Instance | BindingFlags.NonPublic)
                        .Invoke(link, new object[] { new MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0) });
                    TestEnvironment.Find<TextBox>(form, "mTextBoxName").Text = "Bay link";
                    Assert.True(form.ButtonFinish.Visible);
                    form.ButtonFinish.PerformClick();
                }, () => result = wizard.ShowDialog());

                Assert.True(shown);
                Assert.Equal(DialogResult.OK, result);
                Assert.Equal((int)PortTypeEnum.Ethernet, wizard.PortType);
                Assert.Equal("Bay link", wizard.ConnectionName);
                Assert.Equal("127.0.0.1", wizard.ConnectionIPAddress);
                Assert.Equal(7, wizard.ConnectionDeviceAddress);
            }
        }
    }
}
