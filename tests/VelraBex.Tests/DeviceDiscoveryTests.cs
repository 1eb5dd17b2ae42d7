using System;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using VelraBex.Common;
using VelraBex.Infrastructure.Domain.DPWS;
using VelraBex.Infrastructure.Services;
using Xunit;

namespace VelraBex.Tests
{
    public class DeviceDiscoveryTests
    {
        private static readonly Guid DeviceId = Guid.Parse("0c1ea2d2-5c9e-4a2f-9e3a-0a1b2c3d4e5f");

        public DeviceDiscoveryTests()
        {
            TestSetup.RegisterContainer();
        }

        /// <summary>
        /// A device on this machine that answers WS-Discovery probes on 127.0.0.1:3702, where the
        /// discovery setting points.
        /// </summary>
        private static async Task AnswerProbes(UdpClient device, int count, string xAddrs = "http://127.0.0.1:8080/device")
        {
            for (int i = 0; i < count; i++)
            {
                var request = await device.ReceiveAsync();
                var probe = Encoding.UTF8.GetString(request.Buffer);
                var messageId = Regex.Match(probe, "urn:uuid:[0-9a-f-]+").Value;
                var reply = $@"<?xml version=""1.0"" encoding=""utf-8""?>
<soap:Envelope xmlns:soap=""http://www.w3.org/2003/05/soap-envelope"" xmlns:wsa=""http://schemas.xmlsoap.org/ws/2004/08/addressing"" xmlns:wsd=""http://schemas.xmlsoap.org/ws/2005/04/discovery"" xmlns:dpws=""http://schemas.xmlsoap.org/ws/2006/02/devprof"">
  <soap:Header><wsa:RelatesTo>{messageId}</wsa:RelatesTo></soap:Header>
  <soap:Body><wsd:ProbeMatches><wsd:ProbeMatch>
    <wsa:EndpointReference><wsa:Address>urn:uuid:{DeviceId}</wsa:Address></wsa:EndpointReference>
    <wsd:Types>dpws:Device</wsd:Types>
    <wsd:Scopes>http://www.vendor.example/CyberSecurity/Scope</wsd:Scopes>
    <wsd:XAddrs>{xAddrs}</wsd:XAddrs>
    <wsd:MetadataVersion>3</wsd:MetadataVersion>
  </wsd:ProbeMatch></wsd:ProbeMatches></soap:Body>
</soap:Envelope>";
                var bytes = Encoding.UTF8.GetBytes(reply);
                await device.SendAsync(bytes, bytes.Length, request.RemoteEndPoint);
            }
        }

        [Fact]
        public void DeviceOnThisMachineIsFound()
        {
            using (var device = new UdpClient(new IPEndPoint(IPAddress.Loopback, 3702)))
            {
                var answering = AnswerProbes(device, 1);
                var service = IoC.Resolve<IDpwsService>();
                var boundaries = new Services.DPWS.Domain.DiscoveryBoundaries { Timeout = 1500 };

                var found = service.FindDevices(boundaries);

                Assert.True(answering.Wait(1000), "no probe reached 127.0.0.1:3702");
                var identity = Assert.Single(found);
                Assert.Equal(DeviceId, identity.DeviceId);
                Assert.Equal(new Uri("http://127.0.0.1:8080"), identity.EndPoint);
                Assert.Equal(3, identity.MetadataVersion);
            }
        }

        [Fact]
        public void DeviceAnsweringWithTwoAddressesIsFound()
        {
            using (var device = new UdpClient(new IPEndPoint(IPAddress.Loopback, 3702)))
            {
                var answering = AnswerProbes(device, 1, "http://127.0.0.1:8080/device http://[::1]:8080/device");
                var service = IoC.Resolve<IDpwsService>();

                var found = service.FindDevices(new Services.DPWS.Domain.DiscoveryBoundaries { Timeout = 1500 });

                Assert.True(answering.Wait(1000), "no probe reached 127.0.0.1:3702");
                Assert.Equal(new Uri("http://127.0.0.1:8080"), Assert.Single(found).EndPoint);
            }
        }
    }
}
