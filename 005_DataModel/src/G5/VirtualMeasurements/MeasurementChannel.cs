/*
 * Simulates one measured analog channel. From its RMS Value and Angle, plus optional linked
 * harmonic, peak and scaling channels, it synthesises one cycle of 16-bit sample words. Bit 0 of a
 * word is set when that sample was stored at reduced (coarse) gain, and out-of-range samples are
 * clamped. The item setters move event subscriptions so that, after either parameterised
 * constructor, a change in Value or Angle of this channel, its harmonics or its peak reruns
 * CalculateSampleData. That refreshes SampleData, ValueMax and ValueMin and raises
 * OnWaveFormChanged. A scaling channel instead rescales this channel's Value and shifts its Angle.
 */
using VelraBex.Common;
using VelraBex.Infrastructure.Enums;
using System;
using System.Windows.Controls;
using System.Windows.Media;

namespace DataModel.G5.VirtualMeasurements
{
    public class MeasurementChannel : Channel
    {
        /// <summary>
        /// ConvertScaling acts only on MUL and DIV. Other codes leave a and b exactly as given.
        /// </summary>
        public enum ScalingCodes
        {
            MUL = 0,
            DIV = 1,
            LIMIT = 2,
            MUL_ADD = 3,
            MUL_ADD_MUL2 = 4
        }

        public string DbItemName { get; }
        /// <summary>
        /// dec is the decimal exponent behind DecimalMultiplier and the division of a. n2PreGain
        /// and n2Gain are left-shift counts applied to samples, and n2dGain is a power-of-two
        /// exponent used when n2Gain is not positive.
        /// </summary>
        private readonly int dec;
        private readonly int n2Gain;
        private readonly double n2dGain;
        private readonly int n2PreGain;
        private readonly int scalingCode;
        /// <summary>
        /// a and b form the linear scale: a raw sample is -(signal - b) / a before any gain shifts.
        /// ConvertScaling rewrites both.
        /// </summary>
        private double a;
        private double b;
        private bool coarseGain;
        private int cpu;

        private Channel harm2Item;

        private Channel harm3Item;

        private Channel harm5Item;

        private int n;
        private bool overflow;
        private bool overFlowDisabled;
        private Channel peakItem;
        private Channel scalingItem;

        /// <summary>
        /// This constructor leaves the channel unsubscribed from its own Value and Angle events, so
        /// changes made there do not recompute samples.
        /// </summary>
        public MeasurementChannel()
        {
            Type = ChannelType.Measurement;
        }
        public MeasurementChannel(int cpu, uint bufferAddress, string channelName, int n2PreGain, int n2Gain, double n2dGain, int scalingCode, double a, int n, double b, int dec, string unit, int channelIndex)
            : this()
        {
            this.cpu = cpu;
            IsActive = true;
            BufferAddress = bufferAddress;
            Name = channelName;
            this.n2PreGain = n2PreGain;
            this.n2Gain = n2Gain;
            this.n2dGain = n2dGain;
            this.scalingCode = scalingCode;
            this.a = a;
            this.n = n;
            this.b = b;
            this.dec = dec;
            Unit = unit;
            ChannelIndex = channelIndex;
            // ConvertScaling must run after a, n, b and dec are assigned, because it reads all of
            // them.
            ConvertScaling();
            // Only 0 to 3 decimals are accepted; for example, dec 2 gives a DecimalMultiplier of
            // 100. Any other value logs a warning and leaves IsDecimal and DecimalMultiplier
            // untouched.
            if (dec is >= 0 and <= 3)
            {
                IsDecimal = true;
                DecimalMultiplier = (int)Math.Pow(10, dec);
            }
            else
                EPLogger.Current.Warn(LogPrefix.DataModel, "MeasurementChannel.MeasurementChannel  Virtual measurement channel allocation error: Invalid multiplier", null, new object[] { cpu, bufferAddress, channelName, n2PreGain, n2Gain, scalingCode, a, n, b, dec, unit, channelIndex });
            OnValueChanged += HandleDataChange;
            OnAngleChanged += HandleDataChange;
        }
        /// <summary>
        /// Sets up a channel with unit gains. It skips ConvertScaling, and because dec keeps its
        /// default of 0, DecimalMultiplier is 1. Overflow writes are ignored. The name argument
        /// goes to DbItemName, while the description becomes Name.
        /// </summary>
        public MeasurementChannel(int channelIndex, string name, string unit, string description, bool isActive)
        {
            n2PreGain = 1;
            n2Gain = 1;
            n2dGain = 0;
            scalingCode = 1;
            a = 1;
            n = 1;
            b = 1;
            IsActive = isActive;
            Type = ChannelType.Measurement;
            IsDecimal = true;
            DecimalMultiplier = (int)Math.Pow(10, dec);
            DbItemName = name;
            Name = description;
            Unit = unit;
            ChannelIndex = channelIndex;
            overFlowDisabled = true;
            OnValueChanged += HandleDataChange;
            OnAngleChanged += HandleDataChange;
        }
        /// <summary>
        /// Every set raises OnCoarseGainStateChange, even when the value is unchanged.
        /// </summary>
        public bool CoarseGain
        {
            get => coarseGain;
            set
            {
                coarseGain = value;
                OnCoarseGainStateChange?.Invoke(coarseGain);
            }
        }

        /// <summary>
        /// Unsubscribes the previous channel before subscribing the new one, so replacing or
        /// clearing it leaves no stale handler. Harm3Item, Harm5Item and PeakItem follow the same
        /// pattern.
        /// </summary>
        public Channel Harm2Item
        {
            get => harm2Item;
            set
            {
                if (harm2Item != null)
                {
                    harm2Item.OnValueChanged -= HandleDataChange;
                    harm2Item.OnAngleChanged -= HandleDataChange;
                }

                harm2Item = value;
                if (harm2Item != null)
                {
                    harm2Item.OnValueChanged += HandleDataChange;
                    harm2Item.OnAngleChanged += HandleDataChange;
                }
            }
        }

        public Channel Harm3Item
        {
            get => harm3Item;
            set
            {
                if (harm3Item != null)
                {
                    harm3Item.OnValueChanged -= HandleDataChange;
                    harm3Item.OnAngleChanged -= HandleDataChange;
                }

                harm3Item = value;
                if (harm3Item != null)
                {
                    harm3Item.OnValueChanged += HandleDataChange;
                    harm3Item.OnAngleChanged += HandleDataChange;
                }
            }
        }

        public Channel Harm5Item
        {
            get => harm5Item;
            set
            {
                if (harm5Item != null)
                {
                    harm5Item.OnValueChanged -= HandleDataChange;
                    harm5Item.OnAngleChanged -= HandleDataChange;
                }

                harm5Item = value;
                if (harm5Item != null)
                {
                    harm5Item.OnValueChanged += HandleDataChange;
                    harm5Item.OnAngleChanged += HandleDataChange;
                }
            }
        }
        public bool IsActive { get; }

        /// <summary>
        /// While overflow is disabled, the setter discards the value and raises nothing, so
        /// Overflow stays false.
        /// </summary>
        public bool Overflow
        {
            get => overflow;
            set
            {
                if (!overFlowDisabled)
                {
                    overflow = value;
                    OnOverflowStateChange?.Invoke(overflow);
                }
            }
        }
        public Channel PeakItem
        {
            get => peakItem;
            set
            {
                if (peakItem != null)
                {
                    peakItem.OnValueChanged -= HandleDataChange;
                    peakItem.OnAngleChanged -= HandleDataChange;
                }

                peakItem = value;
                if (peakItem != null)
                {
                    peakItem.OnValueChanged += HandleDataChange;
                    peakItem.OnAngleChanged += HandleDataChange;
                }
            }
        }
        /// <summary>
        /// A scaling channel is wired to ScalingValueChanged and ScalingAngleChanged rather than
        /// HandleDataChange, so it adjusts this channel's Value and Angle instead of recomputing
        /// samples directly.
        /// </summary>
        public Channel ScalingItem
        {
            get => scalingItem;
            set
            {
                if (scalingItem != null)
                {
                    scalingItem.OnValueChanged -= ScalingValueChanged;
                    scalingItem.OnAngleChanged -= ScalingAngleChanged;
                }

                scalingItem = value;
                if (scalingItem != null)
                {
                    scalingItem.OnValueChanged += ScalingValueChanged;
                    scalingItem.OnAngleChanged += ScalingAngleChanged;
                }
            }
        }

        public double ValueMax { get; set; }

        public double ValueMin { get; set; }
        public Brush ChannelColor { get; set; }
        public int ChannelIndex { get; set; }
        public Action<bool> OnCoarseGainStateChange { get; set; }
        public Action<bool> OnOverflowStateChange { get; set; }
        public Action<MeasurementChannel> OnWaveFormChanged { get; set; }
        public uint BufferAddress { get; set; }
        /// <summary>
        /// Holds one cycle of 16-bit words as built by GetWaveFormData. Bit 0 of each word is the
        /// coarse-gain flag.
        /// </summary>
        public short[] SampleData { get; set; }

        /// <summary>
        /// With a scaling channel, that channel's Value is the maximum. It is multiplied by 1000
        /// when the scaling unit starts with 'k' and this channel's unit does not, so Umax of 20 kV
        /// for a V channel gives 20000. Without a scaling channel, the base limit applies.
        /// </summary>
        public override int GetMaxValue()
        {
            if (scalingItem != null)
            {
                if (scalingItem.Unit[0] == 'k' && Unit[0] != 'k')
                    return scalingItem.Value * 1000;
                return scalingItem.Value;
            }
            return base.GetMaxValue();
        }

        /// <summary>
        /// Undoes the coarse-gain reduction for a sample with bit 0 set. It scales by 2^n2dGain
        /// when n2Gain is not positive, and otherwise shifts left by n2Gain (a flagged 101 with
        /// n2Gain 4 gives 1616). Unflagged samples are returned as stored, and an out-of-range
        /// index returns 0.
        /// </summary>
        public double GetUncoarsedSampleData(int sampleIndex)
        {
            if (sampleIndex < 0 || sampleIndex >= SampleData.Length)
                return 0;
            if ((SampleData[sampleIndex] & 1) != 0)
                if (n2Gain <= 0)
                    return SampleData[sampleIndex] * Math.Pow(2, n2dGain);
                else
                    return SampleData[sampleIndex] << n2Gain;
            return SampleData[sampleIndex];
        }

        /// <summary>
        /// Builds one cycle of samples. Each sample is the fundamental sine, plus each harmonic as
        /// a percentage of the fundamental amplitude, plus a decaying peak. The sum is then mapped
        /// through b and a, negated, shifted by the pre-gain and packed into 16 bits. CoarseGain
        /// and Overflow are reset first, then set again by any sample that needs them.
        /// </summary>
        public short[] GetWaveFormData(int samplesPerCycle)
        {
            int num;
            uint num2;
            double num3 = 0;
            int ch = 0;
            int peakIndex = -1;
            CoarseGain = false;
            Overflow = false;
            var array = new short[samplesPerCycle];
            // Converts RMS to peak amplitude in display units: Value 1000 with DecimalMultiplier
            // 10 gives 1000 × 1.414 / 10 ≈ 141.4.
            var num4 = (double)Value;
            num4 *= 1.414213562;
            num4 /= DecimalMultiplier;
            // Converts degrees to radians. The harmonic phases below add k times this value so
            // they stay locked to the fundamental.
            var num5 = (double)Angle;
            num5 *= 6.283185307;
            num5 /= 360.0;
            var peak = GetPeak(ref peakIndex);
            // ch doubles as the ref target for each harmonic angle. A missing harmonic leaves ch
            // unchanged but returns 0, so that harmonic is skipped in the loop anyway.
            var num6 = Get2ndHarm(ref ch);
            double num7 = ch;
            num7 *= 6.283185307;
            num7 /= 360.0;
            num7 += 2.0 * num5;
            var num8 = Get3ndHarm(ref ch);
            double num9 = ch;
            num9 *= 6.283185307;
            num9 /= 360.0;
            num9 += 3.0 * num5;
            var num10 = Get5ndHarm(ref ch);
            double num11 = ch;
            num11 *= 6.283185307;
            num11 /= 360.0;
            num11 += 5.0 * num5;
            // ch is reset here and from now on serves as the sample index.
            ch = 0;
            while (ch < samplesPerCycle)
            {
                num3 = Math.Sin(ch * 6.283185307 / samplesPerCycle + num5);
                num3 *= num4;
                if (num6 > 0.0)
                {
                    var num12 = Math.Sin(ch * 6.283185307 * 2.0 / samplesPerCycle + num7);
                    num12 *= num4;
                    num12 *= num6;
                    num12 /= 100.0;
                    num3 += num12;
                }

                if (num8 > 0.0)
                {
                    var num13 = Math.Sin(ch * 6.283185307 * 3.0 / samplesPerCycle + num9);
                    num13 *= num4;
                    num13 *= num8;
                    num13 /= 100.0;
                    num3 += num13;
                }

                if (num10 > 0.0)
                {
                    var num14 = Math.Sin(ch * 6.283185307 * 5.0 / samplesPerCycle + num11);
                    num14 *= num4;
                    num14 *= num10;
                    num14 /= 100.0;
                    num3 += num14;
                }

                // The peak is added away from zero on the first sample and quartered on each
                // sample after: a peak of 8 contributes 8, then 2, then 0.5, and so on.
                if (peak > 0.0)
                {
                    if (num3 >= 0.0)
                        num3 += peak;
                    else
                        num3 -= peak;
                    peak /= 4.0;
                }

                // Applies the inverse of the linear scale, then inverts the sign and shifts left
                // by n2PreGain.
                num3 -= b;
                num3 /= a;
                num = (int)-num3;
                num <<= n2PreGain;
                num2 = (uint)num;
                // Beyond ±32300, the sample is reduced by n2Gain (or by 2^n2dGain) and bit 0 is
                // set to mark coarse gain. For example, 40000 with n2Gain 2 is stored as 10001. In
                // every other case bit 0 is cleared, so it cannot be mistaken for the flag.
                if (num < -32300 || num > 32300)
                {
                    if (n2Gain > 0)
                    {
                        num >>= n2Gain;
                        num2 >>= n2Gain;
                        num2 |= 1U;
                        CoarseGain = true;
                    }
                    else if (n2dGain > 0.0)
                    {
                        num = (int)(num / Math.Pow(2, n2dGain));
                        num2 = (uint)num;
                        num2 |= 1U;
                        CoarseGain = true;
                    }
                    else
                        num2 &= uint.MaxValue << 1;
                }
                else
                    num2 &= uint.MaxValue << 1;
                // If the value still does not fit a short, Overflow is raised and the word is
                // clamped on that side. Odd or even constants are chosen so bit 0 keeps the
                // coarse-gain flag: 32767 if flagged, 32766 if not.
                if (num is < -32768 or > 32767)
                {
                    Overflow = true;
                    if (num < -32768)
                    {
                        if ((num2 & 1U) != 0U)
                            num2 = 4294934529U;
                        else
                            num2 = 4294934528U;
                    }
                    else if ((num2 & 1U) != 0U)
                        num2 = 32767U;
                    else
                        num2 = 32766U;
                }

                // The cast keeps the low 16 bits of num2, including the flag in bit 0.
                array[ch] = (short)num2;
                ch++;
            }
            return array;
        }

        /// <summary>
        /// Encodes SampleData as four upper-case hex digits per sample, high byte first, so -2
        /// becomes FFFE. The samples are computed on first use.
        /// </summary>
        public string GetWaveFormString()
        {
            var text = string.Empty;
            if (SampleData == null)
                CalculateSampleData();
            var array = SampleData;
            for (var i = 0; i < array.Length; i++)
            {
                var num = array[i];
                var num2 = (byte)(num >> 8);
                var num3 = (byte)num;
                text = text + num2.ToString("X2") + num3.ToString("X2");
            }
            return text;
        }

        /// <summary>
        /// Uses a fixed 32 samples per cycle. ValueMax and ValueMin are taken over the uncoarsed
        /// samples, divided by DecimalMultiplier for decimal channels. OnWaveFormChanged fires last
        /// so listeners see the new range.
        /// </summary>
        private void CalculateSampleData()
        {
            SampleData = GetWaveFormData(32);
            ValueMax = double.MinValue;
            ValueMin = double.MaxValue;
            for (var i = 0; i < SampleData.Length; i++)
            {
                var num = GetUncoarsedSampleData(i);
                if (IsDecimal)
                    num /= DecimalMultiplier;
                ValueMax = Math.Max(ValueMax, num);
                ValueMin = Math.Min(ValueMin, num);
            }
            OnWaveFormChanged?.Invoke(this);
        }

        /// <summary>
        /// For MUL and DIV, multiplies a by 2^n in steps: 65536 for each 16, one step of 256 for 8,
        /// then doubling or halving for the rest. For example, n = -21 divides by 65536 and then by
        /// 2 five times, 2^21 in all. b is then zeroed, and a is divided by 10^dec for dec 1 to 3.
        /// </summary>
        private void ConvertScaling()
        {
            switch ((ScalingCodes)scalingCode)
            {
                case ScalingCodes.MUL:
                case ScalingCodes.DIV:
                    var num = n;
                    if (num < 0)
                    {
                        num = -num;
                        while (num >= 16)
                        {
                            num -= 16;
                            a /= 65536;
                        }

                        if (num >= 8)
                        {
                            num -= 8;
                            a /= 256;
                        }

                        while (num > 0)
                        {
                            num--;
                            a /= 2.0;
                        }
                    }
                    else if (num > 0)
                    {
                        while (num >= 16)
                        {
                            num -= 16;
                            a *= 65536;
                        }

                        if (num >= 8)
                        {
                            num -= 8;
                            a *= 256;
                        }

                        while (num > 0)
                        {
                            n = --num;
                            a *= 2.0;
                        }
                    }
                    b = 0;
                    switch (dec)
                    {
                        case 1:
                            a /= 10;
                            break;
                        case 2:
                            a /= 100;
                            break;
                        case 3:
                            a /= 1000;
                            break;
                    }
                    break;
            }
        }

        /// <summary>
        /// Returns the harmonic percentage and writes its angle into i. With no harmonic channel it
        /// returns 0 and leaves i as it was; Get3ndHarm and Get5ndHarm behave the same way.
        /// </summary>
        private double Get2ndHarm(ref int i)
        {
            if (Harm2Item != null)
            {
                i = Harm2Item.Angle;
                return Harm2Item.Value;
            }
            return 0;
        }

        private double Get3ndHarm(ref int i)
        {
            if (Harm3Item != null)
            {
                i = Harm3Item.Angle;
                return Harm3Item.Value;
            }
            return 0;
        }

        private double Get5ndHarm(ref int i)
        {
            if (Harm5Item != null)
            {
                i = Harm5Item.Angle;
                return Harm5Item.Value;
            }
            return 0;
        }

        /// <summary>
        /// Returns the peak channel's Value, or 0 when no peak channel is linked.
        /// </summary>
        private double GetPeak(ref int peakIndex)
        {
            if (PeakItem != null)
            {
                peakIndex = 0;
                return PeakItem.Value;
            }
            return 0;
        }

        /// <summary>
        /// The old and new values are ignored; any change simply rebuilds the whole cycle.
        /// </summary>
        private void HandleDataChange(int old, int @new)
        {
            CalculateSampleData();
        }

        /// <summary>
        /// Shifts Angle by the scaling channel's angle change and wraps it once into -180..180. For
        /// example, Angle 170 with a +30 change becomes 200, which wraps to -160.
        /// </summary>
        private void ScalingAngleChanged(int oldScalingAngle, int newScalingAngle)
        {
            var num = newScalingAngle - oldScalingAngle;
            var num2 = Angle + num;
            if (num2 < -180)
                num2 += 360;
            else if (num2 > 180)
                num2 -= 360;
            Angle = num2;
        }

        /// <summary>
        /// Scales Value by old/new scaling value, truncated to int: Value 500 with scaling going
        /// from 1000 to 2000 becomes 250. A new scaling of 0 sets Value to 0 instead of dividing.
        /// </summary>
        private void ScalingValueChanged(int oldScalingValue, int newScalingValue)
        {
            if (newScalingValue != 0)
            {
                var num = oldScalingValue / (double)newScalingValue;
                Value = (int)(Value * num);
            }
            else
                Value = 0;
        }
    }
}
