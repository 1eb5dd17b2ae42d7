using System;
using System.IO;
using System.Linq;
using System.Reflection;
using Studio.Data.Driver;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Xunit;

namespace Iec103Drivers.Tests
{
    /// <summary>
    /// The IEC 103 plug-ins as the data facade's DriverCollection finds them: the
    /// Studio.Data.Driver.*.dll files of the program's folder, the type named DriverModule in each.
    /// </summary>
    public class Iec103DriverModuleTests
    {
        private static IDriverModule LoadModule(string fileName)
        {
            string file = Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "Studio.Data.Driver.*.dll")
                .Single(f => Path.GetFileName(f) == fileName);
            Assembly assembly = Assembly.LoadFrom(file);
            Type moduleType = assembly.GetTypes().First(t => t.Name.Equals("DriverModule", StringComparison.InvariantCulture));
            IDriverModule module = assembly.CreateInstance(moduleType.FullName) as IDriverModule;
            Assert.NotNull(module);
            return module;
        }

        [Fact]
        public void Iec103DriverModuleGivesItsManager()
        {
            IDriverModule module = LoadModule("Studio.Data.Driver.Iec103.dll");
            Assert.Equal(new DriverId(ProtocolTypeEnum.IEC103), module.Uid);

            IDriverManager manager = module.GetManager();
            Assert.Same(manager, module.GetManager());
            Assert.Equal(new[] { (int)ProtocolTypeEnum.IEC103 }, manager.ProtocolTypes);
            Assert.Equal("IEC870-5-103", manager.GetProtocolName());
            Assert.Equal(
                "Iec103SerialConnectionProxyFactory,Iec103EthernetConnectionProxyFactory,Iec103ModemConnectionProxyFactory,Iec103ParallelConnectionProxyFactory," +
                "Iec103S30SerialConnectionProxyFactory,Iec103S30ModemConnectionProxyFactory,Iec103DeviceProxyFactory,Iec103DevicePortProxyFactory," +
                "Iec103BTCFolderProxyFactory,Iec103LogFolderProxyFactory,Iec103S30DailyLogsFolderProxyFactory,Iec103S30DataExchangeFolderProxyFactory," +
                "Iec103S30DisturbanceRecordsFolderProxyFactory,Iec103S30FilesFolderProxyFactory,Iec103S30InnerDisturbanceRecordsFolderProxyFactory,Iec103S30StationFolderProxyFactory",
                string.Join(",", manager.ProxyFactories.Select(f => f.GetType().Name)));
            // The facade keys the factories by their supported type, so each must be distinct.
            Assert.Equal(16, manager.ProxyFactories.Select(f => f.SupportedType).Distinct().Count());

            // Without the IEC 103 bridges installed, initializing leaves the driver without features.
            manager.Initialize(IntPtr.Zero);
            Assert.Empty(manager.GetSupportedFeatures((int)ProtocolTypeEnum.IEC103));
            Assert.Null(manager.GetSupportedFeatures((int)ProtocolTypeEnum.Courier));
        }

        [Fact]
        public void Iec103PortFoldersFollowTheDevice()
        {
            IDriverManager manager = LoadModule("Studio.Data.Driver.Iec103.dll").GetManager();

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
        public void ExtendedPlatformDriverModuleGivesItsManager()
        {
            IDriverModule module = LoadModule("Studio.Data.Driver.Iec103.ExtendedPlatform.dll");
            Assert.Equal(new DriverId(ProtocolTypeEnum.IEC870_5_103), module.Uid);

            IDriverManager manager = module.GetManager();
            Assert.Same(manager, module.GetManager());
            Assert.False(manager.GeneralDriver);
            Assert.Equal(new[] { (int)ProtocolTypeEnum.IEC870_5_103 }, manager.ProtocolTypes);
            Assert.Equal("IEC870-5-103", manager.GetProtocolName());
            Assert.Equal(
                "Iec103ExtPlatformSerialConnectionProxyFactory,Iec103ExtPlatformSFTPConnectionProxyFactory",
                string.Join(",", manager.ProxyFactories.Select(f => f.GetType().Name)));
        }

        private static string[] Folders(IDriverManager manager, DataDevicePort port)
        {
            return manager.PrepareDevicePortFolders(port).Select(f => f.FolderTypeId + ":" + f.Filter).ToArray();
        }
    }
}
