using System.Collections.Generic;
using System.IO;
using System.Linq;
using DataModel.G5.VirtualMeasurements;
using SvSender;
using VelraBex.Common;
using VelraBex.Infrastructure.Domain.VirtualInjection;
using VelraBex.Infrastructure.Enums;
using VelraBex.Infrastructure.Services;
using Xunit;

namespace VelraBex.Tests
{
    /// <summary>
    /// Sampled-value injection through the sender library and its native stand-in.
    /// </summary>
    public class VirtualInjectionTests
    {
        public VirtualInjectionTests()
        {
            TestSetup.RegisterContainer();
        }

        private static string ComtradeFile()
        {
            var cfg = Path.Combine(TestSetup.TempFolder(), "fault.cfg");
            File.WriteAllLines(cfg, new[]
            {
                "Station,Relay1,1999",
                "2,2A,0D",
                "1,IL1,A,,A,1,0,0,-32767,32767,1000,1,P",
                "2,UL1,A,,kV,1,0,0,-32767,32767,20,0.1,P",
                "50",
                "1",
                "1000,2",
                "01/01/2024,00:00:00.000000",
                "01/01/2024,00:00:00.100000",
                "ASCII",
                "1"
            });
            return cfg;
        }

        // Starting an injection takes MeasurementChannel keys, whose WPF colour field cannot load
        // under Mono; the parts before and around it are run here.

        [Fact]
        public void ChannelsAreReadFromTheComtradeFile()
        {
            var service = IoC.Resolve<IVirtualInjectionP5Service>();
            var cfg = ComtradeFile();

            var channels = service.GetChannelsFromFile(cfg);

            Assert.Equal(new Dictionary<string, string> { { "IL1 [A]", "A" }, { "UL1 [kV]", "kV" } }, channels);
            Assert.True(service.IsFileInAsciiFormat(cfg));
        }

        [Fact]
        public void FrequencyAndStopGoToTheSender()
        {
            var service = IoC.Resolve<IVirtualInjectionP5Service>();
            Assert.True(SV_Sender.Instance.Init(SV_Sender.Instance.GetInterfacesList().First()));

            var updated = service.UpdateFrequency(60);
            var refused = service.UpdateFrequency(0);
            var stopped = service.StopVirtualInjection();

            Assert.Equal(InjectionMessageType.SendingFrequencyUpdated, updated.MessageType);
            Assert.Equal(InjectionMessageType.LibraryError, refused.MessageType);
            Assert.Contains("Frequency", refused.ExternalMessage);
            Assert.Equal(InjectionMessageType.VirtualInjectionStopped, stopped.MessageType);
        }

        [Fact]
        public void ChannelMappedTwiceIsRefused()
        {
            var service = IoC.Resolve<IVirtualInjectionP5Service>();

            var twice = service.StartVirtualInjection(new Dictionary<IChannel, string>
            {
                { new Channel { Name = "IL1" }, "IL1 [A]" },
                { new Channel { Name = "IL2" }, "IL1 [A]" }
            }, VirtualInjectionMode.FileOnce, ComtradeFile());

            Assert.False(twice.Success);
            Assert.Equal(InjectionMessageType.VirtualInjectionChannelSelectedAsDuplicated, twice.MessageType);
        }

        [Fact]
        public void DeviceIsSwitchedToTestMode()
        {
            var service = IoC.Resolve<IVirtualInjectionP5Service>();
            var db = TestSetup.Configuration("P5", "VS_Test", ("TestMode", RangeType.Set, new[] { "Off", "On", "Secured" }, "Off"));

            Assert.False(service.IsDeviceInTestMode(db.Device));
            service.SetDeviceTestMode(db.Device, DeviceTestMode.On);

            Assert.True(service.IsDeviceInTestMode(db.Device));
            Assert.Equal("On", db.FindDBItem("TestMode").GetDeviceValue());
        }

        [Fact]
        public void WithoutTheDeviceAdapterInitFails()
        {
            var message = IoC.Resolve<IVirtualInjectionP5Service>().InitVirtualInjection();

            Assert.False(message.Success);
            Assert.Equal(InjectionMessageType.AdapterError, message.MessageType);
        }
    }
}
