/*
 * Holds the reference setting and the target setting found at one row of one column, and writes
 * the reference value into the target. The write method is chosen from the setting type. The
 * outcome is stored as a ConversionStatus on the report entry passed in, which ConversionReport
 * later tallies.
 */
namespace Studio.Data.Driver.Courier
{
    using Melrovex.Common;
    using Studio.Data.Driver.File;
    using System;
    using System.Diagnostics;

    public class CellsPair : ElementsPair
    {
        public ISetting ReferenceCell
        {
            get
            {
                return (ISetting) this.referenceElement;
            }
            set
            {
                this.referenceElement = value;
            }
        }

        public ISetting TargetCell
        {
            get
            {
                return (ISetting) this.targetElement;
            }
            set
            {
                this.targetElement = value;
            }
        }

        /// <summary>
        /// The checks run in this order: completeness, equal types, target enabled, then a
        /// type-specific strategy. Differing types give Incompatible and a disabled target gives
        /// TargetReadOnly; in both cases nothing is written. One-sided pairs only record which side
        /// exists.
        /// </summary>
        public void Convert(ConversionReportEntry reportEntry)
        {
            ConversionStatus none;
            switch (base.IsComplete)
            {
                case ElementsPair.PairCompleteness.ReferenceOnly:
                    none = ConversionStatus.ReferenceOnly;
                    break;

                case ElementsPair.PairCompleteness.TargetOnly:
                    none = ConversionStatus.TargetOnly;
                    break;

                case ElementsPair.PairCompleteness.Complete:
                    if (this.TargetCell.Type == this.ReferenceCell.Type)
                    {
                        if (this.TargetCell.Enabled)
                        {
                            // After subtracting 4, type value 4 goes to ConvertBinaryFlags, 7 and
                            // 8 to ConvertNumber, 14 to ConvertStringIndex, and every other type
                            // is copied as text.
                            switch (((int) this.TargetCell.Type) - 4)
                            {
                                case 0:
                                    none = this.ConvertBinaryFlags();
                                    break;

                                case 3:
                                case 4:
                                    none = this.ConvertNumber();
                                    break;

                                case 10:
                                    none = this.ConvertStringIndex();
                                    break;

                                default:
                                    none = this.Transfer();
                                    break;
                            }
                        }
                        else
                        {
                            none = ConversionStatus.TargetReadOnly;
                        }
                    }
                    else
                    {
                        none = ConversionStatus.Incompatible;
                    }
                    break;

                default:
                    none = ConversionStatus.None;
                    Debug.Assert(false);
                    break;
            }
            reportEntry.Status = none;
        }

        /// <summary>
        /// Copies the value only when both the reference and the target currently hold a non-empty
        /// value; otherwise it returns Incompatible.
        /// </summary>
        private ConversionStatus ConvertBinaryFlags()
        {
            if (!string.IsNullOrEmpty(this.ReferenceCell.Value) && !string.IsNullOrEmpty(this.TargetCell.Value))
            {
                return this.Transfer();
            }
            return ConversionStatus.Incompatible;
        }

        /// <summary>
        /// The value, minimum and step of the reference are each parsed and multiplied by their
        /// converted base value. The scaled value is written to the target in dot format. The
        /// method then measures how far (value - min) / step lies from the nearest whole number.
        /// Example: min 0, step 0.5, value 1.25 gives 2.5, whose distance is 0.5, so the result is
        /// ConvertedAlignedToStep. Value 1.5 gives 3.0, distance 0, so the result is Converted. Any
        /// exception gives Incompatible.
        /// </summary>
        private ConversionStatus ConvertNumber()
        {
            ConversionStatus converted = ConversionStatus.None;
            try
            {
                double num = MultiplerParser.ToDouble(this.ReferenceCell.Value);
                num = Conversion.ConvertToDouble(MultiplerParser.GetBaseValue(this.ReferenceCell.Value)) * num;
                double num2 = MultiplerParser.ToDouble(this.ReferenceCell.MinValue);
                num2 = Conversion.ConvertToDouble(MultiplerParser.GetBaseValue(this.ReferenceCell.MinValue)) * num2;
                double num3 = MultiplerParser.ToDouble(this.ReferenceCell.StepSize);
                num3 = Conversion.ConvertToDouble(MultiplerParser.GetBaseValue(this.ReferenceCell.StepSize)) * num3;
                ((ACourierSetting) this.TargetCell).SetValueWithoutReload(Conversion.ToDotFormat(num));
                double num4 = (num - num2) / num3;
                double num5 = ((int) num4) - num4;
                if (num5 < 0.0)
                {
                    num5 = -num5;
                }
                double num6 = 1.0 - num5;
                if (num5 > num6)
                {
                    num5 = num6;
                }
                // The 1E-12 tolerance lets floating-point error in the division still count as
                // aligned.
                if (num5 < 1E-12)
                {
                    converted = ConversionStatus.Converted;
                    return converted;
                }
                converted = ConversionStatus.ConvertedAlignedToStep;
            }
            catch (Exception)
            {
                converted = ConversionStatus.Incompatible;
            }
            return converted;
        }

        /// <summary>
        /// Looks up the reference value in the target's IndexStrings, comparing trimmed text and
        /// taking the first match. The match position is written as decimal text; for example "
        /// Off" against {"On", "Off"} writes "1". With no match, the result is StringNotFound and
        /// the target is left untouched.
        /// </summary>
        private ConversionStatus ConvertStringIndex()
        {
            string str = null;
            int num = 0;
            foreach (string str2 in this.TargetCell.IndexStrings)
            {
                if (str2.Trim() == this.ReferenceCell.Value.Trim())
                {
                    str = num.ToString();
                    break;
                }
                num++;
            }
            if (str == null)
            {
                return ConversionStatus.StringNotFound;
            }
            ((ACourierSetting) this.TargetCell).SetValueWithoutReload(str);
            return ConversionStatus.Converted;
        }

        /// <summary>
        /// Copies the reference value text unchanged.
        /// </summary>
        private ConversionStatus Transfer()
        {
            ((ACourierSetting) this.TargetCell).SetValueWithoutReload(this.ReferenceCell.Value);
            return ConversionStatus.Converted;
        }

        public enum ConversionStatus
        {
            /// <summary>
            /// The status an entry holds until Convert sets it. AddEntry asserts on it in debug
            /// builds.
            /// </summary>
            None,
            ReferenceOnly,
            TargetOnly,
            Converted,
            ConvertedAlignedToStep,
            StringNotFound,
            Incompatible,
            TargetReadOnly
        }
    }
}
