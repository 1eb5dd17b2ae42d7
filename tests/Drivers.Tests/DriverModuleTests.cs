using System;
using System.IO;
using System.Linq;
using System.Reflection;
using Studio.Data.Driver;
using Studio.Data.Model;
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
        public void DriverModuleGivesItsManager(string assemblyName, ProtocolTypeEnum uid, ProtocolTypeEnum[] protocols, int features, string factories)
        {
            IDriverModule module = LoadModule(assemblyName);
            Assert.Equal(new DriverId(uid), module.Uid);

            IDriverManager manager = module.GetManager();
            Assert.Equal(protocols.Select(p => (int)p), manager.ProtocolTypes);
            Assert.Equal(features, (manager.GetSupportedFeatures((int)protocols[0]) ?? new int[0]).Length);
            Assert.Equal(factories, string.Join(",", manager.ProxyFactories.Select(f => f.GetType().Name)));
        }
    }
}
