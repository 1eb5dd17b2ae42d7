/*
 * Sends discovery probes to UDP port 3702 from every usable local address and collects the devices
 * that answer. StartSearch starts one long-running task per address. Each task binds a UdpClient
 * to its address, starts an asynchronous receive loop, sends the probe three times and then waits.
 * OnEndReceive hands each reply to a new thread running CreateDevice, which parses it, adds unseen
 * device IDs to the shared list under the lock and raises OnDeviceFound. Disposing the client at
 * the end of each wait ends that address's receive loop, and the search returns once every task
 * has finished.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Threading.Tasks;

using VelraBex.Common;
using VelraBex.Infrastructure.Enums;
using VelraBex.Infrastructure.Exceptions;
using VelraBex.Services.DPWS.Domain;
using VelraBex.Services.DPWS.Utils;

namespace VelraBex.Services.DPWS
{
    internal sealed class DeviceScanner
    {
        /// <summary>
        /// These are placeholders in the embedded template. The type and scope placeholders are
        /// filled once in the constructor; the message ID is filled on every read of CreateMessage.
        /// </summary>
        private const string DeviceType = "***TYPE_NAMESPACES***";
        private const string DeviceTypeName = "***TYPE_NAMES***";
        private const string MessageId = "***ID***";
        private const int RemoteEndpointPort = 3702;
        private const string Scope = "***SCOPES***";
        private const string TemplatePath = "VelraBex.Services.DPWS.Messages.DeviceDiscoveryTemplate.xml";

        private readonly DiscoveryBoundaries discoveryBoundaries;
        /// <summary>
        /// This list is written by the reply-parsing threads and read by the by-IP waiting loops;
        /// every access goes through locker.
        /// </summary>
        private readonly IList<DiscoveredDeviceIdentity> foundDevices;
        private readonly string ipAddress;
        private readonly string messageTemplate;
        private readonly bool searchByIp;

        private object locker = new object();

        public DeviceScanner(DiscoveryBoundaries boundaries)
        {
            discoveryBoundaries = boundaries;
            foundDevices = new List<DiscoveredDeviceIdentity>();
            using (Stream stream = Assembly.GetAssembly(typeof(DeviceScanner)).GetManifestResourceStream(TemplatePath))
            {
                if (stream == null)
                {
                    throw new DpwsException("Cannot load template from path:VelraBex.Services.DPWS.Messages.DeviceDiscoveryTemplate.xml");
                }

                using (TextReader reader = new StreamReader(stream))
                {
                    messageTemplate = reader.ReadToEnd();
                }

                // Type namespaces and type names are built from the same ordering of types, so
                // each dpN prefix declared here matches the prefix used in the type list.
                messageTemplate = messageTemplate.Replace(DeviceType, discoveryBoundaries.ToTypeNamespaces());
                messageTemplate = messageTemplate.Replace(DeviceTypeName, discoveryBoundaries.ToTypeValues());
                messageTemplate = messageTemplate.Replace(Scope, discoveryBoundaries.ToScopes());
            }
        }

        /// <summary>
        /// Search by IP ends early once a device whose endpoint host equals the address has been
        /// found.
        /// </summary>
        public DeviceScanner(DiscoveryBoundaries boundaries, string ipAddress) : this(boundaries)
        {
            this.ipAddress = ipAddress;
            searchByIp = true;
        }

        public event Action<DiscoveredDeviceIdentity> OnDeviceFound;

        private DiscoveredDeviceIdentity ByIpDevice
        {
            get
            {
                lock (locker)
                {
                    // DnsSafeHost returns an IPv6 host without brackets, so it can match a plain
                    // address string. Ignoring case matters for the hex letters in IPv6 addresses.
                    return foundDevices.FirstOrDefault(x => string.Equals(x.EndPoint.DnsSafeHost, ipAddress, StringComparison.OrdinalIgnoreCase));
                }
            }
        }

        private bool ByIpDeviceFound => ByIpDevice != null;

        private byte[] CreateMessage
        {
            get
            {
                // Every read produces a new GUID. SendDiscoveryMessage reads this once per
                // address, so its three sends share one ID.
                return Encoding.UTF8.GetBytes(messageTemplate.Replace(MessageId, Guid.NewGuid().ToString("D")));
            }
        }

        public DiscoveredDeviceIdentity FindDevice()
        {
            StartSearch();
            // Returns null if no device whose host matches the address answered before all the
            // waits ended.
            return ByIpDevice;
        }

        public void FindDevices()
        {
            StartSearch();
        }

        private void OnEndReceive(IAsyncResult ar)
        {
            try
            {
                // Once SendDiscoveryMessage has disposed the client, this check and the
                // ObjectDisposedException handler stop the loop instead of re-arming it.
                if (((UdpState)ar.AsyncState).UdpClient.Client != null)
                {
                    UdpClient udpClient = ((UdpState)ar.AsyncState).UdpClient;
                    IPEndPoint ipEndPoint = ((UdpState)ar.AsyncState).IpEndPoint;
                    // EndReceive writes the sender's address into the local ipEndPoint. The
                    // endpoint in the state object stays the probe target.
                    byte[] receivedBytes = udpClient.EndReceive(ar, ref ipEndPoint);
                    string messageText = Encoding.UTF8.GetString(receivedBytes);
                    // Parsing runs on its own thread, so the receive can be re-armed at once and
                    // slow parsing does not hold up later replies.
                    Thread thread = new Thread(CreateDevice);
                    thread.Start(messageText);
                    // Re-arming after each datagram keeps the loop running until the client is
                    // disposed.
                    udpClient.BeginReceive(OnEndReceive, (UdpState)ar.AsyncState);
                }
            }
            catch (ObjectDisposedException)
            {
            }
            catch (SocketException)
            {
                // A socket error does not end listening: a new receive is started. If that also
                // fails, the loop for this address stops silently.
                try
                {
                    ((UdpState)ar.AsyncState).UdpClient.BeginReceive(OnEndReceive, (UdpState)ar.AsyncState);
                }
                catch (ObjectDisposedException)
                {
                }
                catch (SocketException)
                {
                }
            }
        }

        private void CreateDevice(object obj)
        {
            string messageText = (string)obj;
            DiscoveredDeviceIdentity device = null;
            try
            {
                device = new DiscoveredDeviceIdentity(messageText);
                if (device != null)
                {
                    lock (locker)
                    {
                        // The same device can answer on several addresses or to each repeated
                        // probe. Only the first reply with a given DeviceId is kept and announced.
                        if (foundDevices.All(x => x.DeviceId != device.DeviceId))
                        {
                            foundDevices.Add(device);
                            if (OnDeviceFound != null)
                            {
                                // The handler is started without this thread waiting for it to
                                // finish.
                                OnDeviceFound.BeginInvoke(device, null, null);
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // A reply that cannot be turned into an identity is logged together with its raw
                // text and otherwise ignored.
                EPLogger.Current.Error(LogPrefix.Common, "DeviceScanner.CreateDevice  Error while creating discovered device identity", e, obj);
            }
        }

        private void SendDiscoveryMessage(IPAddress ip)
        {
            // Port 0 lets the system pick a free local port, so each concurrent task can bind its
            // own address.
            using (UdpClient udpClient = new UdpClient(new IPEndPoint(ip, 0)))
            {
                IPAddress multicastAddress = IpHelpers.GetMulticastAddressFromLocalIpAddress(ip);
                // A unicast address from the settings is sent to directly; only a group is joined.
                if (IsMulticast(multicastAddress))
                {
                    udpClient.JoinMulticastGroup(multicastAddress);
                }

                IPEndPoint remoteEndPoint = new IPEndPoint(multicastAddress, RemoteEndpointPort);
                // Receiving starts before the probe is sent, so an early reply is not lost.
                udpClient.BeginReceive(
                    OnEndReceive,
                    new UdpState
                    {
                        UdpClient = udpClient,
                        IpEndPoint = remoteEndPoint
                    });
                byte[] bytes = CreateMessage;
                // Sending three copies raises the chance that one arrives over UDP. Duplicate
                // answers are dropped by DeviceId in CreateDevice.
                udpClient.Send(bytes, bytes.Length, remoteEndPoint);
                udpClient.Send(bytes, bytes.Length, remoteEndPoint);
                udpClient.Send(bytes, bytes.Length, remoteEndPoint);
                // Only a by-IP search polls. It checks every 10 ms and returns as soon as the
                // wanted device is known, so with a Timeout of 2000 it waits at most about 2 s and
                // can finish much sooner.
                if (searchByIp && !ByIpDeviceFound)
                {
                    Stopwatch stopWatch = new Stopwatch();
                    stopWatch.Start();
                    while (stopWatch.ElapsedMilliseconds <= discoveryBoundaries.Timeout)
                    {
                        if (ByIpDeviceFound)
                        {
                            return;
                        }

                        Thread.Sleep(10);
                    }
                }
                else
                {
                    // Any other search listens for the whole Timeout, because it cannot tell when
                    // the last device has answered.
                    Thread.Sleep(discoveryBoundaries.Timeout);
                }
            }
        }

        private void StartSearch()
        {
            IList<Task> tasks = new List<Task>();
            foreach (NetworkInterface networkInterface in IpHelpers.GetNetworkInterfaces())
            {
                foreach (IPAddress ip in IpHelpers.ExtractIpAddresses(networkInterface))
                {
                    // LongRunning gives each blocking send-and-wait its own thread. The foreach
                    // variable ip is fresh on each iteration, so each lambda captures its own
                    // address.
                    tasks.Add(Task.Factory.StartNew(() => { SendDiscoveryMessage(ip); }, TaskCreationOptions.LongRunning));
                }
            }

            // Blocks the caller until every address has finished waiting. With no usable addresses
            // it returns at once and nothing is found.
            Task.WaitAll(tasks.ToArray());
        }

        private static bool IsMulticast(IPAddress address)
        {
            return address.AddressFamily == AddressFamily.InterNetworkV6
                ? address.IsIPv6Multicast
                : (address.GetAddressBytes()[0] & 0xF0) == 0xE0;
        }

        /// <summary>
        /// Carries the client and the target endpoint through BeginReceive to OnEndReceive.
        /// </summary>
        private class UdpState
        {
            public IPEndPoint IpEndPoint { get; set; }

            public UdpClient UdpClient { get; set; }
        }
    }
}
