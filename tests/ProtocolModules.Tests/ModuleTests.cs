using System;
using System.Collections.Generic;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Library.Classes;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.Modbus;
using Xunit;

namespace ProtocolModules.Tests
{
    public class ModuleTests
    {
        /// <summary>
        /// Installs the general module and then the given module the way the main form does (both in
        /// ViewModulesCollection), runs the check, and uninstalls both.
        /// </summary>
        private static void WithInstalled(Studio.View.Library.Module.AbstractViewModule module, Action<NodeHelperCollection, int> check)
        {
            TestEnvironment.Init();
            var general = new Studio.View.Module.General.ViewModule();
            ViewModulesCollection.Instance.Add(general);
            ViewModulesCollection.Instance.Add(module);
            try
            {
                Assert.True(general.Install());
                int before = general.NodeHelpers.Count;
                Assert.True(module.Install());
                check(general.NodeHelpers, before);
            }
            finally
            {
                ViewModulesCollection.Instance.Uninstall();
            }
        }

        private static DataFileFolder Folder(int folderType, DataDevicePort port)
        {
            return new DataFileFolder(-1, folderType, folderType.ToString(), folderType.ToString(), string.Empty, "*.*", port);
        }

        [Fact]
        public void NonMelrovexModule_Install_GivesDevicesOfNoProtocolTheirOwnHelper()
        {
            WithInstalled(new Studio.View.Module.NonMelrovex.ViewModule(), (helpers, before) =>
            {
                Assert.Equal(before + 1, helpers.Count);
                DataDevice device = new DataDevice(null) { ProtocolType = (int)ProtocolTypeEnum.Unknown };
                Assert.IsType<Studio.View.Module.NonMelrovex.NonMelrovexDeviceNodeHelper>(helpers[device.TypeId]);
            });
        }

        /// <summary>
        /// The E-Pro helpers are keyed by the VelraBex protocol id, so the explorer finds them for the
        /// device, its port and its folders (the logic and mimic folders by their own folder types).
        /// </summary>
        [Fact]
        public void VelraBexModule_Install_RegistersItsHelpersUnderTheTypeIdsOfEProElements()
        {
            WithInstalled(new Studio.View.Module.VelraBex.EProViewModule(), (helpers, before) =>
            {
                Assert.Equal(before + 8, helpers.Count);
                const int epro = (int)ProtocolTypeEnum.VelraBex;
                DataDevice device = new DataDevice(null) { ProtocolType = epro };
                DataDevicePort port = new DataDevicePort(-1, epro, true, device);
                var expected = new Dictionary<IElement, string>
                {
                    { device, "VelraBexDeviceNodeHelper" },
                    { port, "VelraBexDevicePortNodeHelper" },
                    { Folder((int)FileFolderEnum.Settings, port), "VelraBexSettingsFolderNodeHelper" },
                    { Folder((int)FileFolderEnum.Events, port), "VelraBexEventsFolderNodeHelper" },
                    { Folder((int)FileFolderEnum.DR, port), "VelraBexDRFolderNodeHelper" },
                    { Folder((int)FileFolderEnum.IEC61850Ed2, port), "VelraBexIEC61850Ed2FolderNodeHelper" },
                    { Folder(23, port), "VelraBexLogicFolderNodeHelper" },
                    { Folder(22, port), "VelraBexMimicFolderNodeHelper" },
                };
                foreach (var pair in expected)
                {
                    Assert.True(helpers.Contains(pair.Key.TypeId), pair.Value);
                    Assert.Equal(pair.Value, helpers[pair.Key.TypeId].GetType().Name);
                }
            });
        }

        /// <summary>
        /// The Modbus module adds its six helpers to the general tree, each found under its element's type id, and
        /// installs its settings, events and measurements editors for their file types and its settings comparator.
        /// </summary>
        [Fact]
        public void ModbusModule_Install_RegistersItsHelpersEditorsAndComparator()
        {
            WithInstalled(new ModbusViewModule(), (helpers, before) =>
            {
                Assert.Equal(before + 6, helpers.Count);
                const int modbus = (int)ProtocolTypeEnum.Modbus;
                DataDevice device = new DataDevice(null) { ProtocolType = modbus };
                DataDevicePort port = new DataDevicePort(-1, modbus, true, device);
                Assert.IsType<ModbusDeviceNodeHelper>(helpers[device.TypeId]);
                Assert.IsType<ModbusDevicePortNodeHelper>(helpers[port.TypeId]);
                Assert.IsType<ModbusSettingsFolderNodeHelper>(helpers[Folder((int)FileFolderEnum.Settings, port).TypeId]);
                Assert.IsType<ModbusReadoutFolderNodeHelper>(helpers[Folder((int)FileFolderEnum.Readout, port).TypeId]);
                Assert.IsType<ModbusEventsFolderNodeHelper>(helpers[Folder((int)FileFolderEnum.Events, port).TypeId]);
                Assert.IsType<ModbusDRFolderNodeHelper>(helpers[Folder((int)FileFolderEnum.DR, port).TypeId]);

                var files = TestEnvironment.Files;
                foreach (var pair in new[] { new[] { ".set", "Studio Modbus S&R Editor" }, new[] { ".eve", "Studio Modbus Events Viewer" }, new[] { ".mea", "Studio Modbus Measurements Editor" } })
                {
                    Assert.True(files.Editors.Contains(pair[1]), pair[1]);
                    Studio.Data.Facade.FilesManagement.FileType type = files.InstallFileType(pair[0], modbus, "x");
                    Assert.Contains(files.Editors[pair[1]], type.RelatedEditors);
                }
                Assert.Contains(files.Comparators, c => c.ProtocolType == modbus && c.GetType().GetGenericArguments()[0] == typeof(Studio.View.Module.Modbus.Documents.Compare.ModbusCompareDocument));
            });
        }

        /// <summary>
        /// The IEC 61850 module works through its command handlers only: it installs with the shell's services and
        /// adds no tree helpers.
        /// </summary>
        [Fact]
        public void Iec61850Module_Install_SucceedsWithoutTreeHelpers()
        {
            WithInstalled(new Studio.View.Module.IEC61850.IEC61850ViewModule(), (helpers, before) => Assert.Equal(before, helpers.Count));
        }
    }
}
