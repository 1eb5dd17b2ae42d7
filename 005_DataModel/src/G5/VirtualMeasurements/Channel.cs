using VelraBex.Infrastructure.Domain.VirtualInjection;
using System;

namespace DataModel.G5.VirtualMeasurements
{
    public class Channel : IChannel
    {
        public enum ChannelType { Scaling, Harmonics, Measurement };

        private int angle;
        private int value;

        public bool IsDecimal { get; set; }

        public string Name { get; set; }

        public Action<int, int> OnAngleChanged { get; set; } = null;

        public Action<int, int> OnValueChanged { get; set; } = null;

        public int Precision { get; set; }

        public ChannelType Type { get; set; }

        public string Unit { get; set; }

        public int Angle
        {
            get => angle;
            set
            {
                int oldAngle = angle;
                angle = value;
                // Handlers get the old and new angle, called even when the value is unchanged.
                OnAngleChanged?.Invoke(oldAngle, angle);
            }
        }

        public int Value
        {
            get => value;
            set
            {
                int oldValue = this.value;
                this.value = value;
                OnValueChanged?.Invoke(oldValue, this.value);
            }
        }

        public int DecimalMultiplier { get; set; } = 1;

        /// <summary>
        /// Phase angles in degrees for a balanced three-phase set: phase 1 at 0, phase 2 at -120,
        /// phase 3 at 120, line-to-line voltages 30 degrees ahead of their first phase (12 at 30,
        /// 23 at -90, 31 at 150). Residual and unknown names give 0.
        /// </summary>
        public int GetDefaultAngle()
        {
            if (Name == "IL1" || Name == "I'L1" || Name == "VL1" || Name == "VL1y"
                || Name == "VL1z" || Name == "UL1" || Name == "UL1y" || Name == "UL1z"
                || Name == "VAN" || Name == "VANy" || Name == "VANz")
            {
                return 0;
            }

            if (Name == "IL2" || Name == "I'L2" || Name == "VBN" || Name == "VL2" || Name == "UL2")
            {
                return -120;
            }

            if (Name == "IL3" || Name == "I'L3" || Name == "VCN" || Name == "VL3" || Name == "UL3")
            {
                return 120;
            }

            if (Name == "Io")
            {
                return 0;
            }

            if (Name == "Uo" || Name == "Vn" || Name == "Vo")
            {
                return 0;
            }

            if (Name == "VAB" || Name == "VABy" || Name == "VABz" || Name == "V12" || Name == "V12y"
                   || Name == "V12z" || Name == "U12" || Name == "U12y" || Name == "U12z")
            {
                return 30;
            }

            if (Name == "U23" || Name == "VBC" || Name == "V23")
            {
                return -90;
            }

            if (Name == "U31" || Name == "VCA" || Name == "V31")
            {
                return 150;
            }

            return 0;
        }

        /// <summary>
        /// Returns max value for the channel considering its unit. This max value is used for
        /// scaling in the VectorGraph to show.
        ///  Currents is 5000 (A), residual current is 500 (A)
        ///  Voltage is 500000 (V)
        ///  Voltage is 500 (kV)
        ///  Transversal and longitudinal differential is 200 (%)
        ///  Other percentages and all other units are 100
        /// It depends on the name also.
        /// </summary>
        /// <returns></returns>
        public virtual int GetMaxValue()
        {
            if (Unit == "A")
            {
                // Assumes a name of at least two characters; "Io" gives 500 while "IL1" gives
                // 5000. A shorter name throws.
                if (Name[1] == 'o') // Io
                {
                    return 500;
                }
                return 5000;
            }
            if (Unit == "V")
            {
                return 500000;
            }

            if (Unit == "kV")
            {
                return 500;
            }

            if (Unit == "%")
            {
                // Only the first character is checked, so any percentage channel starting with 2,
                // 3 or 5 scales to 200, all others to 100.
                if (Name[0] == '5' || Name[0] == '2' || Name[0] == '3') // Restrictions from P5. For 5xx transversal differential goes to 200%, for 2xX and 3xx longitudinal differential goes to 200%
                {
                    return 200;
                }

                return 100;
            }

            return 100;
        }
    }
}
