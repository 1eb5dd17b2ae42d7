using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Timers;

namespace SvSender
{
    /// <summary>
    /// Process-wide singleton; constructing it starts a timer that polls native status and progress
    /// every 100 ms.
    /// </summary>
    public sealed class SV_Sender : ISV_Sender
    {
        private const char MAC_SEPARATOR = ':';
        private const uint BUFFER_SIZE = 2500;

        private static readonly SV_Sender instance = new SV_Sender();
        public static SV_Sender Instance => instance;

        /// <summary>
        /// Both events are raised on timer pool threads, not on the caller's thread.
        /// </summary>
        public event EventHandler<SamplesProgressEventArgs> SamplesProgressChanged;
        public event EventHandler<StatusEventArgs> StatusChanged;

        public double SamplesProgress
        {
            get { return samplesProgress; }
            private set
            {
                // The events fire only on change; samplesProgress starts at -1 so the first poll
                // always raises an event.
                if (value != samplesProgress)
                {
                    samplesProgress = value;
                    SamplesProgressChanged?.Invoke(this, new SamplesProgressEventArgs(value));
                }
            }
        }

        public Status Status
        {
            get { return status; }
            private set
            {
                if (value != status)
                {
                    status = value;
                    StatusChanged?.Invoke(this, new StatusEventArgs(value));
                }
            }
        }

        /// <summary>
        /// Parses "aa:bb:..." as hex bytes, so "00:11:22:33:44:00" gives six bytes. Any parse or
        /// native failure returns false.
        /// </summary>
        public bool Init(string ownMac = "00:11:22:33:44:00")
        {
            IntPtr nativeMac = IntPtr.Zero;
            bool result = false;

            try
            {
                if (!string.IsNullOrEmpty(ownMac))
                {
                    byte[] byteMac = ownMac.Split(MAC_SEPARATOR).Select(p => Convert.ToByte(p, 16)).ToArray();
                    nativeMac = Marshal.AllocHGlobal(byteMac.Length);
                    Marshal.Copy(byteMac, 0, nativeMac, byteMac.Length);
                }

                // A null or empty MAC passes a zero pointer; the interface name is always null
                // here.
                result = NativeMethods.SV_Init(nativeMac, null) == 1;
            }
            catch (Exception)
            {

            }
            finally
            {
                // FreeHGlobal accepts IntPtr.Zero, so this runs even when no MAC was allocated.
                Marshal.FreeHGlobal(nativeMac);
            }

            return result;
        }

        public bool SetFrequency(double frequency)
        {
            try
            {
                return NativeMethods.SV_UpdateFrequency(frequency) == 1;
            }
            catch (Exception)
            {

            }

            return false;
        }

        public bool SetMode(Mode mode)
        {
            try
            {
                return NativeMethods.SV_SetMode(mode) == 1;
            }
            catch (Exception)
            {

            }
            return false;
        }

        /// <summary>
        /// The native side fills a 2500-byte buffer with names separated by ';'. Returns null on
        /// failure or exception.
        /// </summary>
        public List<string> GetChannelsFromFile(string filename)
        {
            try
            {
                NativeString channels = new NativeString(BUFFER_SIZE);
                if (NativeMethods.SV_GetChannelsFromComtradeFile(filename, channels.Buffer, channels.BufferSize) == 1)
                {
                    string channelsSplitted = channels.ToString();
                    channels.Dispose();

                    return channelsSplitted.Split(';').ToList();
                }
            }
            catch (Exception)
            {

            }

            return null;
        }

        /// <summary>
        /// Each list is sent as one ';'-joined string; a null list becomes an empty string. Scaling
        /// entries map by position to channelsOrder, and 'P' or 'S' marks primary or secondary
        /// scaling.
        /// </summary>
        public bool SetSamplesFromFile(string filename, List<string> channelsOrder = null, List<CustomPSScaling> customPSScaling = null)
        {
            try
            {
                byte result = NativeMethods.SV_PutSamplesFromComtradeFile(
                    filename,
                    string.Join(";", channelsOrder ?? Enumerable.Empty<string>()),
                    string.Join(";", customPSScaling?.Select(p => p.Primary.ToString()) ?? Enumerable.Empty<string>()),
                    string.Join(";", customPSScaling?.Select(p => p.Secondary.ToString()) ?? Enumerable.Empty<string>()),
                    string.Join(";", customPSScaling?.Select(p => p.IsPrimaryScaling ? "P" : "S") ?? Enumerable.Empty<string>()));

                return result == 1;
            }

            catch (Exception)
            {

            }
            return false;
        }

        public bool Start()
        {
            try
            {
                return NativeMethods.SV_Start() == 1;
            }
            catch (Exception)
            {

            }

            return false;
        }

        public bool Stop()
        {
            try
            {
                return NativeMethods.SV_Stop() == 1;
            }
            catch (Exception)
            {

            }

            return false;
        }

        /// <summary>
        /// All native wrappers return true only when the native call returns 1 and turn exceptions
        /// into false.
        /// </summary>
        public bool UpdateChannel(byte channel, double amplitude, double phase)
        {
            try
            {
                return NativeMethods.SV_UpdateSignal(channel, amplitude, phase) == 1;
            }
            catch (Exception)
            {

            }

            return false;
        }

        /// <summary>
        /// Returns an empty string when the native call fails or throws.
        /// </summary>
        public string GetLastError()
        {
            try
            {
                NativeString message = new NativeString(BUFFER_SIZE);
                if (NativeMethods.SV_GetLastError(message.Buffer, message.BufferSize) == 1)
                {
                    string messageOut = message.ToString();
                    message.Dispose();

                    return messageOut;
                }
            }
            catch (Exception)
            {

            }

            return string.Empty;
        }

        /// <summary>
        /// On native failure the list holds only the default MAC string; it is null only after an
        /// exception.
        /// </summary>
        public List<string> GetInterfacesList()
        {
            try
            {
                List<string> interfacesList = new List<string>();
                NativeString interfaces = new NativeString(BUFFER_SIZE);
                if (NativeMethods.SV_GetInterfaces(interfaces.Buffer, interfaces.BufferSize) == 1)
                {
                    string interfacesSplitted = interfaces.ToString();
                    interfaces.Dispose();

                    interfacesList.AddRange(interfacesSplitted.Split(';'));

                }
                else
                {
                    interfacesList.Add("00:11:22:33:44:00");
                }

                return interfacesList;
            }
            catch (Exception)
            {

            }

            return null;
        }

        /// <summary>
        /// The timer starts before Init, so polls run while the native side may still report
        /// NotInitialized.
        /// </summary>
        private SV_Sender()
        {
            checkEventsTimer.AutoReset = true;
            checkEventsTimer.Elapsed += (sender, args) => CheckEvents();
            checkEventsTimer.Start();
        }

        private double GetSamplesProgress()
        {
            try
            {
                return NativeMethods.SV_GetSamplesProgress();
            }
            catch (Exception)
            {

            }

            return 0;
        }

        /// <summary>
        /// The native ushort is cast directly, so a value outside the enum still passes through as
        /// an unnamed Status.
        /// </summary>
        private Status GetStatus()
        {
            try
            {
                return (Status)NativeMethods.SV_GetStatus();
            }
            catch (Exception)
            {

            }

            return Status.NotInitialized;
        }

        /// <summary>
        /// Progress is read before status; each setter raises its own event.
        /// </summary>
        private void CheckEvents()
        {
            SamplesProgress = GetSamplesProgress();
            Status = GetStatus();
        }

        private Status status;
        private System.Timers.Timer checkEventsTimer = new System.Timers.Timer(100);
        private double samplesProgress = -1;
    }
}
