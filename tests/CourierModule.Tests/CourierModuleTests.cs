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
using Studio.Data.Facade.FilesManagement;
using Studio.View.Library.Classes;
using Studio.Infrastructure;
using System.IO;
using Studio.Data.Model.Configuration.Connection;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.Workers;
using Studio.Data.Library.Container;
using Studio.Data.Model.Events;
using Studio.View.Module.Device;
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
        /// Installing the module adds its helpers to the general tree, where the explorer finds each one
        /// under the type id of a Courier device, port or folder (the folders of another protocol keep
        /// the general helpers), links its editors to the Courier file types and adds the .set and
        /// .dnp comparators.
        /// </summary>
        [Fact]
        public void Install_RegistersNodeHelpersEditorsAndComparators()
        {
            TestEnvironment.Init();
            InstalledModules modules = TestEnvironment.InstallModules();
            Assert.True(modules.GeneralInstalled);
            Assert.True(modules.CourierInstalled);
            NodeHelperCollection helpers = modules.General.NodeHelpers;
            IFilesManager files = TestEnvironment.Files;
            int helpersBefore = modules.HelpersBefore;
            int comparatorsBefore = modules.ComparatorsBefore;

            Assert.Equal(helpersBefore + 11, helpers.Count);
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
            Assert.False(new CourierSettingsFolderNodeHelper().IsCompatible(modbusSettings));

            var editors = new Dictionary<string, string>
            {
                { ".set", "Studio Courier S&R Editor" },
                { ".evt", "Studio Events Viewer" },
                { ".dnp", "Studio Courier DNP3 Editor" },
                { ".lng", "Studio Courier Device Text Language Editor" },
                { ".mea", "Studio Courier Measurements Editor" },
            };
            foreach (var pair in editors)
            {
                FileType type = files.Types.GetFileType(pair.Key, Courier);
                Assert.NotNull(type);
                Assert.Contains(type.RelatedEditors, e => e.Name == pair.Value);
                Assert.Contains(files.Editors.Cast<IFileEditor>(), e => e.Name == pair.Value);
            }

            Assert.Equal(comparatorsBefore + 2, files.Comparators.Count);
            var comparators = files.Comparators.Cast<IFilesComparator>().Skip(comparatorsBefore).ToList();
            Assert.Equal(new[] { ".set", ".dnp" }, comparators.Select(c => c.MatchingExtensionRegex));
            Assert.All(comparators, c => Assert.Equal(Courier, c.ProtocolType));
        }

        /// <summary>
        /// Switching a selected CALVITEC device (or a node below it) to edition 1 or 2 sets its edition
        /// mode so that the explorer enables the IEC 61850 folder of that edition only.
        /// </summary>
        [Fact]
        public void SwitchToEdition_EnablesTheIec61850FolderOfThatEdition()
        {
            TestEnvironment.Init();
            Assert.True(TestEnvironment.InstallModules().CourierInstalled);
            DataDevice device = new DataDevice(null) { ProtocolType = (int)ProtocolTypeEnum.IEC103 };
            DataDevicePort port = new DataDevicePort(-1, (int)ProtocolTypeEnum.IEC103, true, device);
            device.Elements.Add(port);
            try
            {
                TestEnvironment.Facade.SelectedElement = new GenericElementProxy<DataDevicePort>(port);

                CommandManager.GetCommand("CALVITECPx40SwitchToEdition2").Execute();
                Assert.True(device.CheckIfFileFolderIsEnabled(FileFolderEnum.IEC61850Ed2));
                Assert.False(device.CheckIfFileFolderIsEnabled(FileFolderEnum.IEC61850));

                CommandManager.GetCommand("CALVITECPx40SwitchToEdition1").Execute();
                Assert.True(device.CheckIfFileFolderIsEnabled(FileFolderEnum.IEC61850));
                Assert.False(device.CheckIfFileFolderIsEnabled(FileFolderEnum.IEC61850Ed2));
            }
            finally
            {
                TestEnvironment.Facade.SelectedElement = null;
            }
        }

        /// <summary>
        /// "Extract all" on the folders of a Courier port: the PSL folder gets one worker per chosen
        /// group, each writing "NNN_Group&lt;n&gt;" with the same free number; the DNP3 and disturbance
        /// folders get their extraction worker; each claims the operation so no other handler adds one.
        /// </summary>
        [Fact]
        public void ExtractAll_AddsTheExtractionWorkersOfTheCourierFolders()
        {
            TestEnvironment.Init();
            TestEnvironment.LoadDrivers();
            Assert.True(TestEnvironment.InstallModules().CourierInstalled);
            string root = Path.Combine(Path.GetTempPath(), "CourierExtractAll-" + Guid.NewGuid().ToString("N"));
            DataStorage storage = new DataStorage("System", string.Empty, Path.Combine(root, "System.mdb"), null);
            DataDevice device = new DataDevice(storage) { ProtocolType = Courier, Name = "Relay", ModelId = "P141" };
            storage.Elements.Add(device);
            DataDevicePort port = new DataDevicePort(-1, Courier, true, device);
            device.Elements.Add(port);
            DataConnectionFolder connections = new DataConnectionFolder(port);
            port.Elements.Add(connections);
            connections.Elements.Add(new DataSerialConnection(-1, "COM", string.Empty, connections) { IsDefault = true });
            DataFileFolder psl = AddFolder(port, FileFolderEnum.PSL, "*.psl");
            DataFileFolder dnp = AddFolder(port, FileFolderEnum.DNP, "*.dnp");
            DataFileFolder dr = AddFolder(port, FileFolderEnum.DR, "*.*");
            File.WriteAllText(Path.Combine(FileSystemAdapter.GetPath(psl), "000_" + LanguageResources.GetString("Group") + "3.psl"), string.Empty);
            try
            {
                FolderOperationEventArgs pslArgs = ExtractAll(psl, new Dictionary<string, object> { { "Group1", true }, { "Group2", false }, { "Group3", true }, { "Group4", null } });
                Assert.True(pslArgs.Processed);
                string group = LanguageResources.GetString("Group");
                Assert.Equal(new[] { "001_" + group + "1.psl", "001_" + group + "3.psl" },
                    pslArgs.Workers.Cast<ExtractPSLWorker>().Select(w => Path.GetFileName(w.ResultPath)));

                FolderOperationEventArgs dnpArgs = ExtractAll(dnp, null);
                Assert.True(dnpArgs.Processed);
                Assert.IsType<ExtractDNPWorker>(Assert.Single(dnpArgs.Workers));

                FolderOperationEventArgs drArgs = ExtractAll(dr, null);
                Assert.True(drArgs.Processed);
                Assert.True(drArgs.ConnectionSupportOutside);
                Assert.Equal(DRWorkModeEnum.Silent, Assert.IsType<ExtractCourierDRWorker>(Assert.Single(drArgs.Workers)).WorkMode);
            }
            finally
            {
                if (Directory.Exists(root))
                    Directory.Delete(root, true);
            }
        }

        /// <summary>
        /// Adding a device analyses its new port's features: the port gets its connection folder and
        /// the folders the Courier driver prepares for a P14x relay (the Courier bridges answer that
        /// no data model says the model speaks DNP3 or IEC 61850), in a system's database.
        /// </summary>
        [Fact]
        public void AnalyzeDeviceFeatures_GivesANewPortItsFolders()
        {
            TestEnvironment.Init();
            TestEnvironment.LoadDrivers();
            string root = Path.Combine(Path.GetTempPath(), "CourierPortFolders-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(root);
            IContainerFacade container = TestEnvironment.Facade.MainContainer;
            DataStorage storage = container.CreateStorage("Site", string.Empty, Path.Combine(root, "Site.s1s"), "*_*_*");
            container.LoadStorage(storage);
            try
            {
                DataDevice device = new DataDevice(-1, Courier, "Relay", "", "P141", "P141311A1M0360J", "P141311A1M0360J", "A", "English", "", "", "", "", "", storage);
                container.Insert(device, storage);
                DataDevicePort port = new DataDevicePort(-1, Courier, true, device);
                container.Insert(port, device);

                TestEnvironment.Facade.AnalyzeDeviceFeatures(device, port);

                Assert.Single(port.Elements.OfType<DataConnectionFolder>());
                Assert.Equal(new[] { FileFolderEnum.Settings, FileFolderEnum.BinaryPsl, FileFolderEnum.MenuTemplates, FileFolderEnum.Events,
                        FileFolderEnum.DR, FileFolderEnum.Readout, FileFolderEnum.PSL, FileFolderEnum.Menu }.Select(f => (int)f),
                    port.Elements.OfType<DataFileFolder>().Select(f => f.FolderTypeId));
            }
            finally
            {
                container.UnloadStorage(storage);
                Directory.Delete(root, true);
            }
        }

        /// <summary>
        /// The disturbance-record folder the Courier driver gives a P141 relay's port is shown in the tree
        /// by the Courier disturbance helper, whose node carries the extract command.
        /// </summary>
        [Fact]
        public void P141DisturbanceFolder_IsShownByTheCourierDisturbanceHelper()
        {
            TestEnvironment.Init();
            TestEnvironment.LoadDrivers();
            NodeHelperCollection helpers = TestEnvironment.InstallModules().General.NodeHelpers;
            DataDevice device = new DataDevice(null) { ProtocolType = Courier, Type = "P141" };
            DataDevicePort port = new DataDevicePort(-1, Courier, true, device);

            DataFileFolder folder = TestEnvironment.Facade.Drivers.GetManager(Courier).PrepareDevicePortFolders(port).Single(f => f.Filter == "*.cfg");

            Assert.IsType<CourierDRFolderNodeHelper>(helpers[folder.TypeId]);
            Assert.NotNull(helpers[folder.TypeId].CreateTLVElement(folder));
        }

        /// <summary>
        /// A Courier device's menu hides Log off for a template only: selecting an ordinary device
        /// after a template shows it again.
        /// </summary>
        [Fact]
        public void DeviceMenu_HidesLogOffForATemplateOnly()
        {
            TestEnvironment.Init();
            TestEnvironment.LoadDrivers();
            DataDevice template = new DataDevice(null) { ProtocolType = Courier, IsTemplate = true };
            DataDevice device = new DataDevice(null) { ProtocolType = Courier };
            var helper = (AbstractNodeHelper)TestEnvironment.InstallModules().General.NodeHelpers[device.TypeId];
            ToolStripItem logOff = helper.NodeContextMenu.Items["mLogOffDeviceTSMI"];

            helper.Select(TestEnvironment.Facade.CreateProxy(template));
            Assert.False(logOff.Available);

            helper.Select(TestEnvironment.Facade.CreateProxy(device));
            Assert.True(logOff.Available);
        }

        private static DataFileFolder AddFolder(DataDevicePort port, FileFolderEnum type, string filter)
        {
            DataFileFolder folder = new DataFileFolder(-1, (int)type, type.ToString(), type.ToString(), string.Empty, filter, port);
            port.Elements.Add(folder);
            Directory.CreateDirectory(FileSystemAdapter.GetPath(folder));
            return folder;
        }

        private static FolderOperationEventArgs ExtractAll(DataFileFolder folder, Dictionary<string, object> parameters)
        {
            IFileFolderProxy proxy = (IFileFolderProxy)TestEnvironment.Facade.CreateProxy(folder);
            FolderOperationEventArgs args = new FolderOperationEventArgs(proxy, FileFolderOperationEnum.ExtractAll, new OperationReporter()) { Params = parameters };
            CommandManager.GetCommand("FileFolderOperation").Execute(null, args);
            return args;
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
        /// language block; with no relay attached the send gets no reply, which the dialog reports,
        /// staying open with Send enabled again.
        /// </summary>
        [Fact]
        public void DialogMenuUpload_ReportsAFailedSendAndStaysOpen()
        {
            TestEnvironment.Init();
            DataDevice device = new DataDevice(null) { ProtocolType = Courier };
            DataDevicePort port = new DataDevicePort(-1, Courier, true, device);
            string menu = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "menu.lng");
            File.WriteAllText(menu, "menu texts");
            IFileProxy proxy = new DummyFileProxy(menu);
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
            Assert.Equal(LanguageResources.GetString("OperationFailed"), hintAfter);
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
