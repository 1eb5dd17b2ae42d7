using System;
using System.Collections.Generic;
using VelraBex.Infrastructure.Domain.Device;
using VelraBex.Infrastructure.Domain.VirtualInjection;
using VelraBex.Infrastructure.Enums;

namespace VelraBex.Infrastructure.Services
{
    /// <summary>
    /// Sampled-value injection into a P5 device.
    /// </summary>
    public interface IVirtualInjectionP5Service : IService
    {
        event EventHandler SamplesProgressChanged;
        event EventHandler StatusChanged;

        double VirtualInjectionSamplesProgress { get; }
        InjectionStatus VirtualInjectionStatus { get; }

        IDictionary<string, string> GetChannelsFromFile(string filePath);
        IInjectionMessage InitVirtualInjection();
        IInjectionMessage StartNpfServiceWhenNotRunning();
        bool IsDeviceInTestMode(IDevice device);
        bool IsFileInAsciiFormat(string filePath);
        bool IsSvProtocolEnabled(IDevice device);
        bool IsWinPcapInstalled();
        void SetDeviceTestMode(IDevice device, DeviceTestMode mode);
        IInjectionMessage StartVirtualInjection(IList<IChannel> channels, double frequency, bool restart = false);
        IInjectionMessage StartVirtualInjection(IDictionary<IChannel, string> map, VirtualInjectionMode injectionMode, string filePath);
        IInjectionMessage StopVirtualInjection();
        void SwitchVirtualInjection(IDevice device, bool isEnabled);
        IInjectionMessage UpdateVirtualInjectionChannel(IChannel channel);
        IInjectionMessage UpdateFrequency(double frequency);
    }
}
