using System;
using System.IO;
using System.Linq;
using System.Reflection;
using Studio.Data.Driver;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Xunit;

namespace ModbusDriver.Tests
{
    /// <summary>
    /// The Modbus plug-in as the data facade's DriverCollection finds it: the
    /// Studio.Data.Driver.*.dll files of the program's folder, the type named DriverModule in each.
    /// </summary>
    public class ModbusDriverModuleTests
    {
        private static IDriverModule LoadModule()
        {
            string file = Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "Studio.Data.Driver.*.dll")
                .Single(f => Path.GetFileName(f) == "Studio.Data.Driver.Modbus.dll");
            Assembly assembly = Assembly.LoadFile(file);
            Type moduleType = assembly.GetTypes().First(t => t.Name.Equals("DriverModule", StringComparison.InvariantCulture));
            IDriverModule module = assembly.CreateInstance(moduleType.FullName) as IDriverModule;
            Assert.NotNull(module);
            return module;
        }

        [Fact]
        public void DriverModuleGivesItsManager()
        {
            IDriverModule module = LoadModule();
            Assert.Equal(new DriverId(ProtocolTypeEnum.Modbus), module.Uid);

            IDriverManager manager = module.GetManager();
            Assert.Same(manager, module.GetManager());
            Assert.Equal(new[] { (int)ProtocolTypeEnum.Modbus }, manager.ProtocolTypes);
            Assert.Equal("Modbus", manager.GetProtocolName());
            Assert.Equal(
                "ModbusSerialConnectionProxyFactory,ModbusEthernetConnectionProxyFactory,ModbusModemConnectionProxyFactory,ModbusParallelConnectionProxyFactory,ModbusDeviceProxyFactory,ModbusDevicePortProxyFactory",
                string.Join(",", manager.ProxyFactories.Select(f => f.GetType().Name)));
            // The facade keys the factories by their supported type, so each must be distinct.
            Assert.Equal(6, manager.ProxyFactories.Select(f => f.SupportedType).Distinct().Count());

            // Without the Modbus bridge installed, initializing leaves the driver without features.
            manager.Initialize(IntPtr.Zero);
            Assert.Empty(manager.GetSupportedFeatures((int)ProtocolTypeEnum.Modbus));
            Assert.Null(manager.GetSupportedFeatures((int)ProtocolTypeEnum.Courier));
            Assert.Null(manager.GetRelayTypes((int)FileFolderEnum.EventLogs));
        }

        [Fact]
        public void PortFoldersFollowTheDevice()
        {
            IDriverManager manager = LoadModule().GetManager();

            var template = new DataDevice(1, (int)ProtocolTypeEnum.Modbus, "Template", "", "P12x", "P123", "1", "", "", "", "", "", "", "", null) { IsTemplate = true };
            var templatePort = new DataDevicePort(2, (int)ProtocolTypeEnum.Modbus, true, template);
            Assert.Equal(new[] { (int)FileFolderEnum.Settings + ":*.set" }, Folders(manager, templatePort));

            var device = new DataDevice(3, (int)ProtocolTypeEnum.Modbus, "Relay", "", "P12x", "P123", "1", "", "", "", "", "", "", "", null);
            var port = new DataDevicePort(4, (int)ProtocolTypeEnum.Modbus, true, device);
            port.Elements.Add(new DataFileFolder(5, (int)FileFolderEnum.EventLogs, "Events", "Events", "", "*.eve", port));
            Assert.Equal(
                new[] { (int)FileFolderEnum.Settings + ":*.set", (int)FileFolderEnum.DisturbanceRecords + ":*.cfg", (int)FileFolderEnum.Readout + ":*.mea;*.csv" },
                Folders(manager, port));
        }

        private static string[] Folders(IDriverManager manager, DataDevicePort port)
        {
            return manager.PrepareDevicePortFolders(port).Select(f => f.FolderTypeId + ":" + f.Filter).ToArray();
        }
    }
}
