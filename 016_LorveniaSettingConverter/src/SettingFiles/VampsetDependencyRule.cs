/*
 * Chooses the Range of a target parameter from the current values of two source enumerations. The
 * first source's selected item index picks a key from MapEnum's item list, and that key selects a
 * map setting. The map's value at the second source's item index is a one-based position in
 * Ranges, and that entry's Range is copied to the target. IsValid checks the counts these lookups
 * rely on.
 */
using System;
using System.Collections.Generic;

using Lorvenia.SettingConverter.Rules;

namespace Lorvenia.SettingConverter.SettingFiles
{
    public class VampsetDependencyRule : SettingDependencyRule
    {
        public Setting Target { get; set; }
        public List<Setting> Sources { get; } = new List<Setting>();
        public List<Setting> Ranges { get; } = new List<Setting>();
        public List<Setting> MapEnum { get; } = new List<Setting>();
        public Dictionary<string, Setting> Maps { get; } = new Dictionary<string, Setting>();

        public VampsetDependencyRule()
        {
        }

        /// <summary>
        /// valueIndex selects the entry in each source's Value vector. Example: a source 0 value
        /// found at item index 1 picks key mapValueItems[1]; if the map under that key holds 3 at
        /// source 1's item index, Ranges[2]'s Range is copied. The chosen key is written to slot 0
        /// of MapEnum's Value, whatever valueIndex is.
        /// </summary>
        public override void Apply(int valueIndex)
        {
            if (IsValid())
            {
                string sourceKey0 = Sources[0].GetVectorProperty("Value").Values[valueIndex];
                List<string> sourceValueItems0 = Sources[0].GetVectorProperty("ValueItems").Values;

                string sourceKey1 = Sources[1].GetVectorProperty("Value").Values[valueIndex];
                List<string> sourceValueItems1 = Sources[1].GetVectorProperty("ValueItems").Values;

                List<string> mapValueItems = MapEnum[0].GetVectorProperty("ValueItems").Values;

                int sourceKeyIndex0 = sourceValueItems0.IndexOf(sourceKey0);
                int sourceKeyIndex1 = sourceValueItems1.IndexOf(sourceKey1);

                // A value missing from either source's item list leaves the target unchanged.
                if (sourceKeyIndex0 != -1 && sourceKeyIndex1 != -1)
                {
                    string targetKey = mapValueItems[sourceKeyIndex0];

                    if (Maps.TryGetValue(targetKey, out var map))
                    {
                        MapEnum[0].GetVectorProperty("Value").SetValue(0, targetKey);

                        if (Target is VampsetFileParameter parameter && parameter.RangeType == VampsetFileParameterRangeType.RANGE)
                        {
                            int index = ExpressionFactory.ConvertToInt(map.GetVectorProperty("Value").Values[sourceKeyIndex1]);
                            string range = Ranges[index - 1].GetScalarProperty("Range").GetValue();

                            Target.GetScalarProperty("Range").SetValue(range);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Beyond the member counts, MapEnum must have at least as many items as source 0, and
        /// every map at least as many values as source 1 has items, so the indexes Apply takes from
        /// the source lists stay in bounds.
        /// </summary>
        public bool IsValid()
        {
            bool retVal = Sources.Count == 2 && Target != null && Ranges.Count > 0 && MapEnum.Count == 1 && Maps.Count > 0; 

            if (retVal)
            {
                int sourceValueCount0 = Sources[0].GetVectorProperty("ValueItems").Values.Count;
                retVal = MapEnum[0].GetVectorProperty("ValueItems").Values.Count >= sourceValueCount0;
            }

            if (retVal)
            {
                int sourceValueCount1 = Sources[1].GetVectorProperty("ValueItems").Values.Count;

                foreach (var map in Maps.Values)
                {
                    retVal = map.GetVectorProperty("Value").Values.Count >= sourceValueCount1;

                    if (!retVal)
                    {
                        break;
                    }
                }
            }

            if (!retVal)
            {
                Loggers.Debug("Setting dependency rule is invalid.");
            }

            return retVal;
        }
    }
}
