/*
 * Drives the singleton SV_Sender library to send virtual sampled-value measurements to a device
 * through a USB network adapter, and reads or writes the related device parameters. Before
 * injecting, a caller can check that WinPcap is installed and the NPF driver is running, then call
 * InitVirtualInjection to bind the library to the adapter's MAC. SwitchVirtualInjection writes the
 * device's VM_Enable parameter and subscribes to or unsubscribes from the library's events.
 * Injection then runs either manually, from per-channel values and a frequency, or from a COMTRADE
 * file with a channel mapping. Any library failure is turned into a LibraryError message carrying
 * the library's last error text.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net.NetworkInformation;
using System.Text.RegularExpressions;
using DataModel.G5.VirtualMeasurements;
using VelraBex.Common;
using VelraBex.Common.Extensions;
using VelraBex.Common.Utils;
using VelraBex.Infrastructure.Domain.Device;
using VelraBex.Infrastructure.Domain.VirtualInjection;
using VelraBex.Infrastructure.Enums;
using VelraBex.Infrastructure.Services;
using VelraBex.Services.Domain;
using Microsoft.Win32;
using RelayCom.VepsetStack;
using SvSender;
using Channel = DataModel.G5.VirtualMeasurements.Channel;
using ChannelType = DataModel.G5.VirtualMeasurements.Channel.ChannelType;

namespace VelraBex.Services;

public class VirtualInjectionP5Service(ILogger logger) : BaseService(logger), IVirtualInjectionP5Service
{
    /// <summary>
    /// Values are positions in a parameter's RangeOptions array: Off selects the first option and
    /// On the second.
    /// </summary>
    private enum VirtualInjectionEnabled
    {
        Off=0,
        On=1
    }
    
    public event EventHandler? SamplesProgressChanged;
    public event EventHandler? StatusChanged;

    private const string KeyValueProperty = "DisplayName";
    private const string StartProperty = "Start";

    private const string WinPcapWindows1064Bit = @"HKEY_LOCAL_MACHINE\SOFTWARE\WOW6432Node\Microsoft\Windows\CurrentVersion\Uninstall\WinPcapInst";
    private const string WinPcapWindows732Bit = @"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\WinPcapInst";
    
    private const string NpfRegistryKey = @"HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\NPF";

    /// <summary>
    /// Channel values are multiplied by this before they reach the library, so 100 is sent as about
    /// 141.42.
    /// </summary>
    private static readonly double Sqrt2 = Math.Sqrt(2);

    public double VirtualInjectionSamplesProgress => SvSenderApi.SamplesProgress;

    /// <summary>
    /// The cast keeps the library's numeric status value, so both enums must share numbering.
    /// </summary>
    public InjectionStatus VirtualInjectionStatus => (InjectionStatus)SvSenderApi.Status;

    private static SV_Sender SvSenderApi => SV_Sender.Instance;

    /// <summary>
    /// Maps each channel name from the file to the unit inside its brackets, for example "IA [A]"
    /// to "A". A null or empty list from the library gives an empty dictionary. A name without '['
    /// makes ExtractUnit throw IndexOutOfRangeException.
    /// </summary>
    public IDictionary<string, string> GetChannelsFromFile(string filePath)
    {
        var channels = SvSenderApi.GetChannelsFromFile(filePath);

        if (channels == null || !channels.Any())
        {
            return new Dictionary<string, string>();
        }
        
        // Null and empty names are dropped first, so they are never reported as duplicates.
        channels = channels.Where(x => !string.IsNullOrEmpty(x)).ToList();
        Dictionary<string, string> channelsExtracted = new();
        foreach (var channel in channels)
        {
            if (channelsExtracted.ContainsKey(channel))
            {
                throw new FileLoadException($"{nameof(VirtualInjectionP5Service)}.{nameof(GetChannelsFromFile)} Channel in comtrade file cfg is duplicated");
            }
            channelsExtracted.Add(channel, ExtractUnit(channel));
        }            
        
        return channelsExtracted;
    }
    /// <summary>
    /// Returns AdapterError without calling the library when no matching adapter MAC is found. A
    /// failed Init is reported with the library's own error text.
    /// </summary>
    public IInjectionMessage InitVirtualInjection()
    {
        var npInterface = GetZallanexInterface();
        if (string.IsNullOrEmpty(npInterface))
        {
            return new InjectionMessage(false, InjectionMessageType.AdapterError);
        }

        if (SvSenderApi.Init(npInterface))
        {
            return new InjectionMessage(true, InjectionMessageType.VirtualInjectionInitialized);
        }

        return GetLibraryMessage();
    }

    /// <summary>
    /// Returns null when the driver already runs. Otherwise the message's success flag is the
    /// result of the start attempt, and the registry check decides which command is used.
    /// </summary>
    public IInjectionMessage? StartNpfServiceWhenNotRunning()
    {
        if (!IsNpfDriverRunning())
        {
            return new InjectionMessage(StartNpfDriver(UpdateNpfServiceAutoStart()), InjectionMessageType.NpfDeviceDriverStarted);
        }
        return null;
    }
    
    /// <summary>
    /// True only when the NPF Start value exists, parses as an integer and differs from auto-start.
    /// A missing or non-numeric value gives false, so only a plain start is issued.
    /// </summary>
    private bool UpdateNpfServiceAutoStart()
    {
        var npfRegistryValue = Registry.GetValue(NpfRegistryKey, StartProperty, null);
        int npfAutoStartValue;
        if (npfRegistryValue != null && int.TryParse(npfRegistryValue.ToString(), out npfAutoStartValue) && 
            npfAutoStartValue != (int) Win32ServiceStartTypes.SERVICE_AUTO_START)
        {
            return true;
        }
        return false;
    }

    /// <summary>
    /// Runs cmd hidden with the runas verb, which asks for elevation. In the rewrite case, the
    /// chained commands delete Start, add it again as DWORD 2, then start npf, and each step runs
    /// only if the previous one succeeded.
    /// </summary>
    private bool StartNpfDriver(bool updateNpfAutoStart)
    {
        string arguments = "/c net start npf";
        if (updateNpfAutoStart)
        {
            arguments = "/C REG DELETE HKEY_LOCAL_MACHINE\\SYSTEM\\CurrentControlSet\\Services\\NPF /v Start /f " +
                        " && REG ADD HKEY_LOCAL_MACHINE\\SYSTEM\\CurrentControlSet\\Services\\NPF /v " +
                        " Start /t REG_DWORD /d 2" +
                        "  && net start npf";
        }
        
        Process cmd = new ()
        {
            StartInfo =
            {
                WindowStyle = ProcessWindowStyle.Hidden,
                FileName = "cmd.exe",
                Arguments = arguments,
                Verb = "runas"
            }
        };
        
        try
        {
            cmd.Start();
            cmd.WaitForExit();
        }
        catch (System.ComponentModel.Win32Exception)
        {
            Logger.Warn(LogPrefix.DeviceComm, "User canceled command 'net start npf'");
            return false;
        }

        // True means only that the process started and exited. The command's exit code is not
        // read.
        return true;
    }

    /// <summary>
    /// Pipes "sc query npf" into a shell and matches "STATE ... RUNNING" in the output, ignoring
    /// case.
    /// </summary>
    private static bool IsNpfDriverRunning()
    {
        Process cmd = new()
        {
            StartInfo =
            {
                FileName = "cmd.exe",
                RedirectStandardInput = true,
                RedirectStandardOutput = true,
                CreateNoWindow = true,
                UseShellExecute = false
            }
        };
        cmd.Start();
        
        cmd.StandardInput.WriteLine("sc query npf");
        cmd.StandardInput.Flush();
        // Closing standard input lets cmd exit, so WaitForExit can return.
        cmd.StandardInput.Close();
        cmd.WaitForExit();

        var regex = new Regex("STATE.*RUNNING", RegexOptions.IgnoreCase);

        string output = cmd.StandardOutput.ReadToEnd();

        return regex.IsMatch(output);
    }

    /// <summary>
    /// Finds the current device value's index in RangeOptions and compares it with DeviceTestMode
    /// values. On and Secured count as test mode. A value not in the list (-1), a missing parameter
    /// or a non-Device input gives false.
    /// </summary>
    public bool IsDeviceInTestMode(IDevice device)
    {
        if (device is Device vepsetDevice)
        {
            var testMode = vepsetDevice.ParameterDB.FindDBItem("TestMode");
            if (testMode?.RangeOptions != null)
            {
                switch (Array.IndexOf(testMode.RangeOptions, testMode.GetDeviceValue()))
                {
                    case (int)DeviceTestMode.Off:
                        return false;
                    case (int)DeviceTestMode.On:
                    case (int)DeviceTestMode.Secured:
                        return true;
                    default:
                        return false;
                }
            
            }
        }

        return false;
    }

    /// <summary>
    /// Scans the lines from the last one backward for "ASCII", ignoring case. If the file cannot be
    /// read, the warning is logged and the empty sequence makes the result false.
    /// </summary>
    public bool IsFileInAsciiFormat(string filePath)
    {
        var cfgContents = Enumerable.Empty<string>();

        try
        {
            cfgContents = Enumerable.Reverse(File.ReadAllLines(filePath));
        }
        catch (Exception ex)
        {
            EPLogger.Current.Warn(LogPrefix.Log, $"{nameof(VirtualInjectionP5Service)}.{nameof(IsFileInAsciiFormat)}  File {filePath} could not be read", ex);
        }

        return cfgContents.Any(x => x.ToUpper().Contains("ASCII"));
    }

    /// <summary>
    /// Enabled only when the SV_Protocol value sits at index 1 of its options.
    /// </summary>
    public bool IsSvProtocolEnabled(IDevice device)
    {
        var svProtocol = (device as Device).ParameterDB.FindDBItem("SV_Protocol");
        var protocolValueIndex = Array.IndexOf(svProtocol.RangeOptions, svProtocol.GetDeviceValue());
        return protocolValueIndex == (int) VirtualInjectionEnabled.On;
    }

    /// <summary>
    /// The major version is the text before the first dot, for example 10 from "10.0.19045". A
    /// major version of 10 or more selects the WOW6432Node uninstall key, and an empty version
    /// string gives false.
    /// </summary>
    public bool IsWinPcapInstalled()
    {
        var operatingSys = OperatingSystemHelper.GetOperatingSystemVersion();
        if (!string.IsNullOrEmpty(operatingSys))
        {
            var registryKey = int.Parse(operatingSys.Split('.')[0]) >= 10 ? WinPcapWindows1064Bit : WinPcapWindows732Bit;
            var winpcap = Registry.GetValue(registryKey, KeyValueProperty, null);
            return CheckIfVersionHigherThan413(winpcap);
        }
        else
        {
            return false;
        }
    }

    /// <summary>
    /// Reads the DisplayName value, parses a version out of it and compares it with 4.1.3. A
    /// missing value or one that cannot be parsed gives false.
    /// </summary>
    private static bool CheckIfVersionHigherThan413(object registryKey)
    {
        if (registryKey == null)
        {
            return false;
        }
        var currentWinpcapVersion = registryKey.ToString();
        Version installedVersionOfWinPcap = currentWinpcapVersion.GetVersionFromString();
        if (installedVersionOfWinPcap == null)
        {
            return false;
        }
        Version versionRequired = new Version("4.1.3");
        return ValidationHelper.IsVersionGreaterOrEqual(versionRequired, installedVersionOfWinPcap);
    }

    /// <summary>
    /// Writes the option at the enum's integer position, so DeviceTestMode must follow RangeOptions
    /// order. A non-Device input or a missing TestMode parameter changes nothing.
    /// </summary>
    public void SetDeviceTestMode(IDevice device, DeviceTestMode mode)
    {
        if (device is not Device vepsetDevice)
        {
            return;
        }

        var testMode = vepsetDevice.ParameterDB.FindDBItem("TestMode");
        if (testMode == null)
        {
            return;
        }
        testMode.SetUserValue(testMode.RangeOptions[(int) mode]);
        vepsetDevice.WriteDataItem(testMode);
    }

    /// <summary>
    /// Sets manual mode, then the frequency, then each measurement channel, then starts. The first
    /// failure returns the library error and leaves the earlier steps applied. Non-measurement
    /// channels are skipped, and restart only changes the success message type.
    /// </summary>
    public IInjectionMessage StartVirtualInjection(IList<IChannel> channels, double frequency, bool restart = false)
    {
        if (!SvSenderApi.SetMode(Mode.Manual))
        {
            return GetLibraryMessage();
        }

        if (!SvSenderApi.SetFrequency(frequency))
        {
            return GetLibraryMessage();
        }

        foreach (var channel in channels.Where(x=>((Channel)x).Type==ChannelType.Measurement).Cast<MeasurementChannel>().ToList())
        {
            if (!UpdateChannel(channel))
            {
                return GetLibraryMessage();
            }
        }

        if (!SvSenderApi.Start())
        {
            return GetLibraryMessage();
        }

        if (!restart)
        {
            return new InjectionMessage(true, InjectionMessageType.VirtualInjectionStarted);
        }
        
        return new InjectionMessage(true, InjectionMessageType.VirtualInjectionRestarted);
    }

    public IInjectionMessage StartVirtualInjection(IDictionary<IChannel, string> map,
        VirtualInjectionMode injectionMode, string filePath)
    {
        // Two channels mapped to the same file channel are rejected before the library is touched.
        // Empty values mean unmapped and may repeat.
        if(map.Where(x=>!string.IsNullOrEmpty(x.Value)).GroupBy(x => x.Value).Any(x => x.Count() > 1))
        {
            return new InjectionMessage(false, InjectionMessageType.VirtualInjectionChannelSelectedAsDuplicated);
        }
        
        // The cast relies on VirtualInjectionMode and Mode sharing numeric values.
        if (!SvSenderApi.SetMode((Mode)injectionMode))
        {
            return GetLibraryMessage();
        }

        var channelsOrder = GetChannelsOrder(map);

        if (!SvSenderApi.SetSamplesFromFile(filePath, channelsOrder, null))
        {
            return GetLibraryMessage();
        }

        if (!SvSenderApi.Start())
        {
            return GetLibraryMessage();
        }
        return new InjectionMessage(true, InjectionMessageType.VirtualInjectionStarted);
    }

    public IInjectionMessage StopVirtualInjection()
    {
        if (!SvSenderApi.Stop())
        {
            return GetLibraryMessage();
        }
        return new InjectionMessage(true, InjectionMessageType.VirtualInjectionStopped);
    }

    /// <summary>
    /// Each call with true adds another subscription to both library events, and false removes one.
    /// </summary>
    public void SwitchVirtualInjection(IDevice device, bool isEnabled)
    {
        Device vepsetDevice = (Device) device;
        var virtualMeasurementEnable = vepsetDevice.ParameterDB.FindDBItem("VM_Enable");
        virtualMeasurementEnable.SetUserValue(isEnabled ? virtualMeasurementEnable.RangeOptions[(int) VirtualInjectionEnabled.On] : virtualMeasurementEnable.RangeOptions[(int) VirtualInjectionEnabled.Off]);
        vepsetDevice.WriteDataItem(virtualMeasurementEnable);
        
        EnableEventHandlers(isEnabled);
    }

    public IInjectionMessage? UpdateVirtualInjectionChannel(IChannel channel)
    {
        if (UpdateChannel((MeasurementChannel)channel))
        {
            return new InjectionMessage(true, InjectionMessageType.VirtualInjectionChannelUpdated);
        }
        return GetLibraryMessage();
    }
    
    public IInjectionMessage? UpdateFrequency(double frequency)
    {
        if (SvSenderApi.SetFrequency(frequency))
        {
            return new InjectionMessage(true, InjectionMessageType.SendingFrequencyUpdated);
        }
        return GetLibraryMessage();
    }

    /// <summary>
    /// Reads the library's last error, logs it and returns a failed LibraryError message that
    /// carries the error text.
    /// </summary>
    private static IInjectionMessage GetLibraryMessage()
    {
        string lastError = SvSenderApi.GetLastError();
        
        EPLogger.Current.Error(LogPrefix.DeviceComm, $"{nameof(VirtualInjectionP5Service)}.{nameof(GetLibraryMessage)}  An error occurred while handling SvSender.dll. Message: {lastError}");
        return new InjectionMessage(false, InjectionMessageType.LibraryError, lastError);
    }

    /// <summary>
    /// Returns the adapter's MAC only if the library lists interfaces, the OS has an adapter whose
    /// description contains the fixed device text, and the formatted MAC appears in the library's
    /// list. Otherwise it returns an empty string.
    /// </summary>
    private static string GetZallanexInterface()
    {
        var npInterfaces = SvSenderApi.GetInterfacesList();
        if (npInterfaces == null || !npInterfaces.Any())
        {
            return string.Empty;
        }
        var networkInterface = NetworkInterface.GetAllNetworkInterfaces().FirstOrDefault(x => x.Description.Contains(@"Zallanex Electric USB Remote NDIS Device"));
        if (networkInterface == null)
        {
            return string.Empty;
        }
        var mac = networkInterface.GetFormattedMac();

        if (!npInterfaces.Contains(mac))
        {
            return string.Empty;
        }
        return mac;
    }

    /// <summary>
    /// Channel indices are 1-based and the library's are 0-based, so channel 3 with value 10 is
    /// sent as index 2 with about 14.142. The angle is passed unchanged.
    /// </summary>
    private static bool UpdateChannel(MeasurementChannel channel)
    {
        return SvSenderApi.UpdateChannel((byte) (channel.ChannelIndex - 1), channel.Value * Sqrt2, channel.Angle);
    }

    /// <summary>
    /// Builds 11 entries for channel indices 1 to 11. Each entry holds the file channel mapped to
    /// that index, using the first match, or an empty string. For example, a map of channel 2 to
    /// "IB [A]" gives "", "IB [A]", then nine empty entries. Every key must be a
    /// MeasurementChannel.
    /// </summary>
    private static List<string> GetChannelsOrder(IDictionary<IChannel, string> map)
    {
        var channelsOrder = new List<string>();
        for (var i = 1; i < 12; i++)
        {
            bool isMapped = false;
            foreach (var pair in map)
            {
                if ((pair.Key as MeasurementChannel).ChannelIndex == i)
                {
                    channelsOrder.Add(pair.Value);
                    isMapped = true;
                    break;
                }
            }

            if (!isMapped)
            {
                channelsOrder.Add(string.Empty);
            }
        }

        return channelsOrder;
    }

    /// <summary>
    /// Splitting "VA [kV]" on both brackets gives "VA ", "kV" and "", so the second part is the
    /// unit.
    /// </summary>
    private static string ExtractUnit(string channel)
    {
        return channel.Split('[', ']')[1];
    }
    private void EnableEventHandlers(bool enable)
    {
        if (enable)
        {
            SvSenderApi.StatusChanged += OnStatusChanged;
            SvSenderApi.SamplesProgressChanged += OnSamplesProgressChanged;
        }
        else
        {
            SvSenderApi.StatusChanged -= OnStatusChanged;
            SvSenderApi.SamplesProgressChanged -= OnSamplesProgressChanged;   
        }
    }

    /// <summary>
    /// Forwards the library's sender and arguments unchanged.
    /// </summary>
    private void OnSamplesProgressChanged(object sender, SamplesProgressEventArgs e)
    {
        SamplesProgressChanged?.Invoke(sender, e);
    }
    private void OnStatusChanged(object sender, StatusEventArgs e)
    {
        StatusChanged?.Invoke(sender, e);
    }
}
