using System;
using System.Collections.Generic;

namespace SvSender
{
    /// <summary>
    /// Contract for the sender; every operation reports failure through its return value rather
    /// than by throwing.
    /// </summary>
    public interface ISV_Sender
    {
        event EventHandler<SamplesProgressEventArgs> SamplesProgressChanged;
        event EventHandler<StatusEventArgs> StatusChanged;

        double SamplesProgress { get; }
        Status Status { get; }

        /// <summary>
        /// The MAC is colon-separated hex; an empty string leaves the choice to the native side.
        /// </summary>
        bool Init(string ownMac = "00:11:22:33:44:00");
        bool SetMode(Mode mode);

        bool Start();
        bool Stop();

        bool SetFrequency(double frequency);
        bool UpdateChannel(byte channel, double amplitude, double phase);

        List<string> GetChannelsFromFile(string filename);
        /// <summary>
        /// Both lists are optional, and their entries pair up by index.
        /// </summary>
        bool SetSamplesFromFile(string filename, List<string> channelsOrder = null, List<CustomPSScaling> customPSScaling = null);

        string GetLastError();

        List<string> GetInterfacesList();
    }
}
