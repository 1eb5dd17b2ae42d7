using System;
using System.IO;
using System.Linq;
using System.Reflection;
using Studio.Data.Driver;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Xunit;

namespace Drivers.Tests
{
    /// <summary>
    /// Each driver plug-in is found as the data facade's DriverCollection finds it: every
    /// Studio.Data.Driver.*.dll in the program's folder, the type named DriverModule in it.
    /// </summary>
    public class DriverModuleTests
    {
        private static IDriverModule LoadModule(string assemblyName)
        {
            string folder = AppDomain.CurrentDomain.BaseDirectory;
            string file = Directory.GetFiles(folder, "Studio.Data.Driver.*.dll")
                .Single(f => Path.GetFileNameWithoutExtension(f) == assemblyName);
            Assembly assembly = Assembly.LoadFrom(file);
            Type moduleType = assembly.GetTypes().First(t => t.Name.Equals("DriverModule", StringComparison.InvariantCulture));
            IDriverModule module = assembly.CreateInstance(moduleType.FullName) as IDriverModule;
            Assert.NotNull(module);
            return module;
        }

        [Theory]
        [InlineData("Studio.Data.Driver.VelraBex", ProtocolTypeEnum.M_Socket, new[] { ProtocolTypeEnum.M_Socket }, 4, "VelraBexEthernetConnectionProxyFactory,VelraBexSerialConnectionProxyFactory")]
        [InlineData("Studio.Data.Driver.NonMelrovex", ProtocolTypeEnum.UserProtocol, new[] { ProtocolTypeEnum.Unknown }, 0, "NonMelrovexDeviceProxyFactory")]
        [InlineData("Studio.Data.Driver.Iec61850", ProtocolTypeEnum.Iec61850, new[] { ProtocolTypeEnum.Courier, ProtocolTypeEnum.IEC103 }, 0, "Iec61850DeviceProxyFactory")]
        [InlineData("Studio.Data.Driver.Courier", ProtocolTypeEnum.Courier, new[] { ProtocolTypeEnum.Courier }, 0, "CourierSerialConnectionProxyFactory,CourierEthernetConnectionProxyFactory,CourierModemConnectionProxyFactory,CourierParallelConnectionProxyFactory,CourierDeviceProxyFactory,CourierDevicePortProxyFactory,CourierPSLFolderProxyFactory,CourierDNPFolderProxyFactory")]
        [InlineData("Studio.Data.Driver.Iec103", ProtocolTypeEnum.IEC103, new[] { ProtocolTypeEnum.IEC103 }, -1,
            "Iec103SerialConnectionProxyFactory,Iec103EthernetConnectionProxyFactory,Iec103ModemConnectionProxyFactory,Iec103ParallelConnectionProxyFactory," +
            "Iec103S30SerialConnectionProxyFactory,Iec103S30ModemConnectionProxyFactory,Iec103DeviceProxyFactory,Iec103DevicePortProxyFactory," +
            "Iec103BTCFolderProxyFactory,Iec103LogFolderProxyFactory,Iec103S30DailyLogsFolderProxyFactory,Iec103S30DataExchangeFolderProxyFactory," +
            "Iec103S30DisturbanceRecordsFolderProxyFactory,Iec103S30FilesFolderProxyFactory,Iec103S30InnerDisturbanceRecordsFolderProxyFactory,Iec103S30StationFolderProxyFactory")]
        [InlineData("Studio.Data.Driver.Iec103.ExtendedPlatform", ProtocolTypeEnum.IEC870_5_103, new[] { ProtocolTypeEnum.IEC870_5_103 }, 0, "Iec103ExtPlatformSerialConnectionProxyFactory,Iec103ExtPlatformSFTPConnectionProxyFactory")]
        [InlineData("Studio.Data.Driver.Modbus", ProtocolTypeEnum.Modbus, new[] { ProtocolTypeEnum.Modbus }, -1,
            "ModbusSerialConnectionProxyFactory,ModbusEthernetConnectionProxyFactory,ModbusModemConnectionProxyFactory,ModbusParallelConnectionProxyFactory,ModbusDeviceProxyFactory,ModbusDevicePortProxyFactory")]
        public void DriverModuleGivesItsManager(string assemblyName, ProtocolTypeEnum uid, ProtocolTypeEnum[] protocols, int features, string factories)
        {
            IDriverModule module = LoadModule(assemblyName);
            Assert.Equal(new DriverId(uid), module.Uid);

            IDriverManager manager = module.GetManager();
            Assert.Equal(protocols.Select(p => (int)p), manager.ProtocolTypes);
            // The IEC 103 and Modbus features come with the start of their bridges (NativeBridgeTests).
            if (features >= 0)
                Assert.Equal(features, (manager.GetSupportedFeatures((int)protocols[0]) ?? new int[0]).Length);
            Assert.Equal(factories, string.Join(",", manager.ProxyFactories.Select(f => f.GetType().Name)));
            // The facade keys the factories by their supported type, so each must be distinct.
            Assert.Equal(manager.ProxyFactories.Count(), manager.ProxyFactories.Select(f => f.SupportedType).Distinct().Count());
        }

        [Fact]
        public void Iec103PortFoldersFollowTheDevice()
        {
            IDriverManager manager = LoadModule("Studio.Data.Driver.Iec103").GetManager();

            var template = new DataDevice(1, (int)ProtocolTypeEnum.IEC103, "Template", "", "PK38", "1", "1", "", "", "", "", "", "", "", null) { IsTemplate = true };
            var templatePort = new DataDevicePort(2, (int)ProtocolTypeEnum.IEC103, true, template);
            Assert.Equal(new[] { (int)FileFolderEnum.Settings + ":*.k8v;*.xml" }, Folders(manager, templatePort));

            var device = new DataDevice(3, (int)ProtocolTypeEnum.IEC103, "Relay", "", "PK38", "1", "1", "", "", "", "", "", "", "", null);
            var port = new DataDevicePort(4, (int)ProtocolTypeEnum.IEC103, true, device);
            port.Elements.Add(new DataFileFolder(5, (int)FileFolderEnum.Log, "Logs", "Logs", "", "*.txt", port));
            Assert.Equal(
                new[] { (int)FileFolderEnum.Settings + ":*.k8v;*.xml", (int)FileFolderEnum.BTC + ":*.btc", (int)FileFolderEnum.Menu + ":*.*",
                        (int)FileFolderEnum.DR + ":*.cfg", (int)FileFolderEnum.Readout + ":*.*" },
                Folders(manager, port));

            // An S30 station gets its files branch (with three inner folders) and its records folder.
            var station = new DataDevice(6, (int)ProtocolTypeEnum.IEC103, "Station", "", "PK38", "1", "1", "", "", "", "", "", "", "", null) { IsS30Device = true };
            var stationPort = new DataDevicePort(7, (int)ProtocolTypeEnum.IEC103, true, station);
            Assert.Equal(
                new[] { (int)FileFolderEnum.Files + ":*.*", (int)FileFolderEnum.DailyLogs + ":*.*", (int)FileFolderEnum.DataExchange + ":*.*",
                        (int)FileFolderEnum.InnerDisturbanceRecords + ":*.*", (int)FileFolderEnum.DisturbanceRecords + ":*.*" },
                Folders(manager, stationPort));
        }

        [Fact]
        public void ModbusPortFoldersFollowTheDevice()
        {
            IDriverManager manager = LoadModule("Studio.Data.Driver.Modbus").GetManager();

            var template = new DataDevice(1, (int)ProtocolTypeEnum.Modbus, "Template", "", "P12x", "P123", "1", "", "", "", "", "", "", "", null) { IsTemplate = true };
            var templatePort = new DataDevicePort(2, (int)ProtocolTypeEnum.Modbus, true, template);
            Assert.Equal(new[] { (int)FileFolderEnum.Settings + ":*.set" }, Folders(manager, templatePort));

            var device = new DataDevice(3, (int)ProtocolTypeEnum.Modbus, "Relay", "", "P12x", "P123", "1", "", "", "", "", "", "", "", null);
            var port = new DataDevicePort(4, (int)ProtocolTypeEnum.Modbus, true, device);
            port.Elements.Add(new DataFileFolder(5, (int)FileFolderEnum.EventLogs, "Events", "Events", "", "*.eve", port));
            Assert.Equal(
                new[] { (int)FileFolderEnum.Settings + ":*.set", (int)FileFolderEnum.DR + ":*.cfg", (int)FileFolderEnum.Readout + ":*.mea;*.csv" },
                Folders(manager, port));
        }

        private static string[] Folders(IDriverManager manager, DataDevicePort port)
        {
            return manager.PrepareDevicePortFolders(port).Select(f => f.FolderTypeId + ":" + f.Filter).ToArray();
        }
    }
}
