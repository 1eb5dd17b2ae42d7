using VelraBex.Infrastructure.Domain.VirtualInjection;
using System;
using System.Collections.Generic;

namespace DataModel.G5.VirtualMeasurements
{
    public class MeasurementSet
    {
        public static readonly double FrequencyMax = 100;
        public static readonly double FrequencyMin = 1;

        private readonly int setIndex;
        /// <summary>
        /// Scaling helpers hold full-scale values. Their Unit drives the k-prefix correction in
        /// GetMaxValue, as with Umax in kV.
        /// </summary>
        private readonly Channel voltageScaling = new() { Name = "Umax", Unit = "kV", Precision = 10, Value = 20, Type = Channel.ChannelType.Scaling };
        private readonly Channel currentBScaling = new() { Name = "I'max", Unit = "A", Precision = 10, Value = 1000, Type = Channel.ChannelType.Scaling };
        private readonly Channel currentScaling = new() { Name = "Imax", Unit = "A", Precision = 10, Value = 1000, Type = Channel.ChannelType.Scaling };
        /// <summary>
        /// The harmonic helpers are shared by every added channel, so a single change to a harmonic
        /// value recomputes all of their waveforms.
        /// </summary>
        private readonly Channel harm2 = new() { Name = "2.harm", Unit = "%", Precision = 100, Value = 0, Type = Channel.ChannelType.Harmonics };
        private readonly Channel harm3 = new() { Name = "3.harm", Unit = "%", Precision = 100, Value = 0, Type = Channel.ChannelType.Harmonics };
        private readonly Channel harm5 = new() { Name = "5.harm", Unit = "%", Precision = 100, Value = 0, Type = Channel.ChannelType.Harmonics };
        private readonly Channel ioPeak = new() { Name = "Iopeak", Unit = "A", Precision = 10, Value = 0, Type = Channel.ChannelType.Scaling };
        private readonly Channel ioScaling = new() { Name = "Iomax", Unit = "A", Precision = 10, Value = 100, Type = Channel.ChannelType.Scaling };
        protected bool running;

        public MeasurementSet(int setIndex)
        {
            Channel[] array = [currentScaling, currentBScaling, voltageScaling, ioScaling, ioPeak, harm2, harm3, harm5];
            Channels.AddRange(array);
            this.setIndex = setIndex;
        }
        public List<Channel> Channels { get; } = new List<Channel>();

        /// <summary>
        /// Number of cycles to play
        /// </summary>
        public int Cycles { get; set; }
        public Action<Channel> OnChannelAdded { get; set; }
        public Action<int, MeasurementChannel> OnNewPlayerData { get; set; }

        public Action<int, int, double> OnPlayerStart { get; set; }
        public Action<int> OnPlayerStop { get; set; }

        public double Frequency { get; set; } = 50;

        /// <summary>
        /// The channel is listed and linked to its helpers before OnChannelAdded runs. An Io
        /// channel gets both ioScaling and ioPeak. A name with no match gets null helpers, so
        /// GetMaxValue falls back to the base limit.
        /// </summary>
        public void AddMeasurementChannel(MeasurementChannel channel)
        {
            Channels.Add(channel);
            channel.ScalingItem = GetScalingItem(channel);
            channel.PeakItem = GetPeakItem(channel);
            channel.Harm2Item = harm2;
            channel.Harm3Item = harm3;
            channel.Harm5Item = harm5;
            OnChannelAdded?.Invoke(channel);
            channel.OnWaveFormChanged += NewWaveFormData;
        }

        /// <summary>
        /// running is set before the data is pushed, so later waveform changes are forwarded too.
        /// The pushes come before OnPlayerStart, which receives the set index, cycle count and
        /// frequency. Returns null.
        /// </summary>
        public virtual IInjectionMessage Start()
        {
            running = true;
            foreach (var channel in Channels)
                if (channel is MeasurementChannel measurementChannel)
                    OnNewPlayerData?.Invoke(setIndex, measurementChannel);
            OnPlayerStart?.Invoke(setIndex, Cycles, Frequency);
            return null;
        }

        public virtual IInjectionMessage Stop()
        {
            running = false;
            OnPlayerStop?.Invoke(setIndex);
            return null;
        }

        private Channel GetPeakItem(Channel channel)
        {
            if (channel.Name is "Io" or "Io1" or "Io2" or "Io3")
                return ioPeak;
            return null;
        }

        /// <summary>
        /// Matching is exact and case-sensitive; unmatched names get no scaling channel.
        /// </summary>
        private Channel GetScalingItem(Channel channel)
        {
            if (channel.Name is "IL1" or "IL2" or "IL3")
                return currentScaling;
            if (channel.Name is "I'L1" or "I'L2" or "I'L3")
                return currentBScaling;
            if (channel.Name is "UL1" or "UL1y" or "UL1z" or "UL2" or "UL3" or "U12" or "U12y" or "U12z" or "U23" or "U31"
                or "Ucomm" or "VAN" or "VANy" or "VANz" or "VBN" or "VCN" or "VAB" or "VABy" or "VABz" or "VBC" or "VCA"
                or "VL1" or "VL1y" or "VL1z" or "VL2" or "VL3" or "V12" or "V12y" or "V12z" or "V23" or "V31" or "Vcomm")
                return voltageScaling;
            if (channel.Name is "Io" or "Io1" or "Io2" or "Io3")
                return ioScaling;
            return null;
        }

        /// <summary>
        /// Waveform updates are dropped while the set is stopped.
        /// </summary>
        protected virtual void NewWaveFormData(MeasurementChannel channel)
        {
            if (running)
                OnNewPlayerData?.Invoke(setIndex, channel);
        }
    }
}
