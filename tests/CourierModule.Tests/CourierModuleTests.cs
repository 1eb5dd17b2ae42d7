using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Melrovex.Common;
using Melrovex.TLV.Tree;
using Studio.Data.Driver.Courier;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Module.Courier;
using Studio.View.Module.Courier.Documents.Dialogs;
using Studio.View.Module.Courier.Documents.Events;
using Studio.View.Module.Document.EventsDocument;
using Studio.View.Module.General.NodeHelper;
using Xunit;

namespace CourierModule.Tests
{
    public class CourierModuleTests
    {
        private const int Courier = (int)ProtocolTypeEnum.Courier;

        /// <summary>
        /// The Courier helpers join the general tree the way CourierViewModule.InstallNodeHelpers adds
        /// them; the explorer then finds each one under the type id of a Courier device, port or
        /// folder, while the folders of another protocol keep the general helpers.
        /// </summary>
        [Fact]
        public void CourierNodeHelpers_AreFoundUnderTheTypeIdsOfCourierElements()
        {
            TestEnvironment.Init();
            var general = new Studio.View.Module.General.ViewModule();
            try
            {
                Assert.True(general.Install());
                NodeHelperCollection helpers = general.NodeHelpers;
                INodeHelper[] courierHelpers =
                {
                    new CourierDeviceNodeHelper(), new CourierDevicePortNodeHelper(), new CourierEventsFolderNodeHelper(),
                    new CourierSettingsFolderNodeHelper(), new CourierReadoutFolderNodeHelper(), new CourierMenuFolderNodeHelper(),
                    new CourierPSLFolderNodeHelper(), new CourierDNPFolderNodeHelper(), new CourierDRFolderNodeHelper(),
                    new CourierIEC61850FolderNodeHelper(), new CourierIEC61850Ed2FolderNodeHelper(),
                };
                foreach (INodeHelper helper in courierHelpers)
                    helpers.Add(helper);

                DataDevice device = new DataDevice(null) { ProtocolType = Courier };
                DataDevicePort port = new DataDevicePort(-1, Courier, true, device);
                Assert.IsType<CourierDeviceNodeHelper>(helpers[device.TypeId]);
                Assert.IsType<CourierDevicePortNodeHelper>(helpers[port.TypeId]);

                var expected = new Dictionary<FileFolderEnum, Type>
                {
                    { FileFolderEnum.Settings, typeof(CourierSettingsFolderNodeHelper) },
                    { FileFolderEnum.DR, typeof(CourierDRFolderNodeHelper) },
                    { FileFolderEnum.Events, typeof(CourierEventsFolderNodeHelper) },
                    { FileFolderEnum.PSL, typeof(CourierPSLFolderNodeHelper) },
                    { FileFolderEnum.Menu, typeof(CourierMenuFolderNodeHelper) },
                    { FileFolderEnum.DNP, typeof(CourierDNPFolderNodeHelper) },
                    { FileFolderEnum.IEC61850, typeof(CourierIEC61850FolderNodeHelper) },
                    { FileFolderEnum.Readout, typeof(CourierReadoutFolderNodeHelper) },
                    { FileFolderEnum.IEC61850Ed2, typeof(CourierIEC61850Ed2FolderNodeHelper) },
                };
                foreach (var pair in expected)
                {
                    DataFileFolder folder = new DataFileFolder(-1, (int)pair.Key, pair.Key.ToString(), pair.Key.ToString(), string.Empty, "*.*", port);
                    Assert.Equal(pair.Value, helpers[folder.TypeId].GetType());
                    Assert.True(helpers[folder.TypeId].IsCompatible(folder));
                }

                DataDevicePort modbusPort = new DataDevicePort(-1, (int)ProtocolTypeEnum.Modbus, true, null);
                DataFileFolder modbusSettings = new DataFileFolder(-1, (int)FileFolderEnum.Settings, "Settings", "Settings", string.Empty, "*.*", modbusPort);
                Assert.False(helpers.Contains(modbusSettings.TypeId));
                Assert.False(courierHelpers[3].IsCompatible(modbusSettings));
            }
            finally
            {
                general.Uninstall();
            }
        }

        /// <summary>
        /// The events viewer lists one node per Courier event (time stamp, header) with its detail
        /// lines below it; each event type is a filter, and switching one off hides its events.
        /// </summary>
        [Fact]
        public void CourierEventDocument_ShowsEventsWithTheirDetails_AndFiltersThemByType()
        {
            TestEnvironment.Init();
            ACourierEventFile file = new ACourierEventFile();
            file.EventsCollection.Add(new ACourierEvent { Type = "Alarm", TimeStamp = "01/02/2026 10:00:00.000", HeaderText = "Field Volts Fail ON", Details = "Event Value: 1\r\nGroup 1" });
            file.EventsCollection.Add(new ACourierEvent { Type = "Fault", TimeStamp = "01/02/2026 10:00:01.250", HeaderText = "Trip A", Details = "Fault Time: 10:00:01.250" });

            using (var document = new EventDocument())
            {
                document.ShowData(file, "events");
                TLVModel model = document.Model;

                List<BaseItem> events = model.GetChildren(TreePath.Empty).Cast<BaseItem>().ToList();
                Assert.Equal(new[] { "01/02/2026 10:00:00.000", "01/02/2026 10:00:01.250" }, events.Select(e => e.Parameter));
                Assert.Equal(new[] { "Field Volts Fail ON", "Trip A" }, events.Select(e => e.Value));
                Assert.Equal(new[] { "Event Value", "Group 1" }, events[0].Childrens.Select(c => c.Parameter));
                Assert.Equal(new[] { "1", string.Empty }, events[0].Childrens.Select(c => c.Value));
                Assert.Equal("10:00:01.250", events[1].Childrens.Single().Value);
                Assert.False(model.IsLeaf(new TreePath(new object[] { events[0] })));
                Assert.True(model.IsLeaf(new TreePath(new object[] { events[0], events[0].Childrens[0] })));

                Assert.Equal(new[] { "Alarm", "Fault" }, model.Filters.Select(f => f.Name));
                model.Filters["Alarm"].Enabled = false;
                BaseItem shown = model.GetChildren(TreePath.Empty).Cast<BaseItem>().Single();
                Assert.Equal("Trip A", shown.Value);
            }
        }

        /// <summary>
        /// The menu-text send dialog sends the file over the chosen parallel port into the chosen
        /// language block; a send that fails (no device library here) is reported in the dialog,
        /// which stays open with Send enabled again.
        /// </summary>
        [Fact]
        public void DialogMenuUpload_ReportsAFailedSendAndStaysOpen()
        {
            TestEnvironment.Init();
            DataDevice device = new DataDevice(null) { ProtocolType = Courier };
            DataDevicePort port = new DataDevicePort(-1, Courier, true, device);
            IFileProxy proxy = new DummyFileProxy(System.IO.Path.Combine(System.IO.Path.GetTempPath(), "menu.lng"));
            bool started = false, ended = false, open = false;
            string hintBefore = null, hintAfter = null;
            DialogResult result;

            using (DialogMenuUpload dialog = new DialogMenuUpload(device, port, proxy))
            using (Timer timer = new Timer { Interval = 100 })
            {
                Button send = (Button)dialog.Controls.Find("mSendButton", true).Single();
                Label hint = Descendants(dialog).OfType<Label>().Single(l => l.Dock == DockStyle.Top);
                int ticks = 0;
                timer.Tick += (s, e) =>
                {
                    if (++ticks > 100)
                    {
                        // A send still running refuses Close; OK closes the dialog whatever runs.
                        timer.Stop();
                        dialog.DialogResult = DialogResult.OK;
                        return;
                    }
                    if (!started)
                    {
                        ((ComboBox)dialog.Controls.Find("mComboBoxLPTPort", true).Single()).SelectedIndex = 1;
                        ((RadioButton)dialog.Controls.Find("mRadioButtonLanguage3", true).Single()).Checked = true;
                        hintBefore = hint.Text;
                        send.PerformClick();
                        started = !send.Enabled;
                        return;
                    }
                    if (!send.Enabled)
                        return;
                    ended = true;
                    hintAfter = hint.Text;
                    open = dialog.Visible && dialog.DialogResult == DialogResult.None;
                    timer.Stop();
                    dialog.Close();
                };
                timer.Start();
                result = dialog.ShowDialog();
            }

            Assert.True(started);
            Assert.True(ended);
            Assert.True(open);
            Assert.NotEqual(hintBefore, hintAfter);
            Assert.NotEqual(DialogResult.OK, result);
        }

        private static IEnumerable<Control> Descendants(Control control)
        {
            yield return control;
            foreach (Control child in control.Controls)
                foreach (Control c in Descendants(child))
                    yield return c;
        }

        private class EventDocument : CourierEventDocument
        {
            public TLVModel Model
            {
                get { return TreeListModel; }
            }
        }
    }
}
