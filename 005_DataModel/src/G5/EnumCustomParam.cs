/*
 * Maps the options of a default enum parameter onto a custom parameter's options by position, so
 * values worded as default options can be translated. The constructor builds the map only when
 * both option arrays exist and differ, then attaches itself to the custom parameter.
 * GetConvertedRange and IsEnumInvalid use the map afterwards.
 */
using VelraBex.Common.Common.Extensions;
using VelraBex.Infrastructure.Common.Extensions;
using System.Collections.Generic;
using System.Linq;

namespace DataModel.G5
{
    public class EnumCustomParam
    {
        public Dictionary<string, string> DefaultEnumMap { get; } = new Dictionary<string, string>();

        public EnumCustomParam(Parameter customItem, Parameter defaultItem)
        {
            CustomParam = customItem;
            DefaultParam = defaultItem;
            if (!AnyIsNull && !IsIdentical)
            {
                // Pairs options by index up to the shorter array. For example, default {A,B,C} and
                // custom {X,Y} map A to X and B to Y, and C stays unmapped.
                for (int i = 0; i < System.Math.Min(customItem.RangeOptions.Length, defaultItem.RangeOptions.Length); i++)
                {
                    // A repeated default option keeps its first pairing.
                    if (!DefaultEnumMap.ContainsKey(defaultItem.RangeOptions[i]))
                    {
                        DefaultEnumMap.Add(defaultItem.RangeOptions[i], customItem.RangeOptions[i]);
                    }
                }

                customItem.EnumCustomEnumObject = this;
            }
        }

        public Parameter CustomParam { get; }

        public Parameter DefaultParam { get; }

        public bool IsIdentical
        {
            get
            {
                if (AnyIsNull)
                {
                    return false;
                }

                return CustomParam.RangeOptions.SequenceEqual(DefaultParam.RangeOptions);
            }
        }

        public bool AnyIsNull
        {
            get
            {
                return (CustomParam?.RangeOptions == null) || (DefaultParam?.RangeOptions == null);
            }
        }

        public bool IsEnumInvalid(string srcVal, string[] destRange)
        {
            // The source value is invalid when it is not found, via ContainsIgnoreCase, among the
            // converted targets.
            return !GetConvertedRange(destRange).ContainsIgnoreCase(srcVal);
        }

        public string[] GetConvertedRange(string[] targetRange)
        {
            var convertedRanges = new List<string>();

            foreach (string targetVal in targetRange)
            {
                // Takes the first key for which ContainsIgnoreCase holds against the target. Its
                // mapped custom option replaces the target.
                string source = DefaultEnumMap.Keys.FirstOrDefault(x => x.ContainsIgnoreCase(targetVal));

                if (source != null)
                {
                    convertedRanges.Add(DefaultEnumMap[source]);
                }
                else
                {
                    // A target that matches no key is passed through unchanged.
                    convertedRanges.Add(targetVal);
                }
            }

            return convertedRanges.ToArray();
        }
    }
}
