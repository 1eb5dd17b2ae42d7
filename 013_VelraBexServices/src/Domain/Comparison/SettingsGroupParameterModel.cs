/*
 * Models a parameter set repeated across numbered settings groups, with a selector parameter, a
 * group-count parameter and per-parameter visibility flags for each side. GroupCountValue reads
 * the count from the right side when GroupCount occurs only there and from the left otherwise,
 * falling back to 0. SGParameterVisibility holds one left and one right flag array per parameter,
 * sized by the count given at construction. The visibility queries look those entries up by
 * parameter name.
 */
using VelraBex.Common.Common;
using VelraBex.Common.Common.Utils;
using VelraBex.Infrastructure.Enums.Comparison;
using System;
using System.Collections.Generic;
using System.Linq;

namespace VelraBex.Services.Domain.Comparison
{

    public class SGParameterVisibility
    {
        public string ParameterName { get; }
        public bool[] LeftGroupVisibility { get; }

        public bool[] RightGroupVisibility { get; }

        /// <summary>
        /// Both arrays get groupCountValue entries, all false until set, and a negative count
        /// throws.
        /// </summary>
        public SGParameterVisibility(string parameterName, int groupCountValue)
        {
            ParameterName = parameterName;
            LeftGroupVisibility = new bool[groupCountValue];
            RightGroupVisibility = new bool[groupCountValue];
        }

        /// <summary>
        /// visibilities must not be longer than the group count or the index goes out of range,
        /// while a shorter array leaves the later groups unchanged.
        /// </summary>
        public void SetVisibility(bool firstSide, bool[] visibilities)
        {
            for (int i = 0; i < visibilities.Length; i++)
            {
                if (firstSide)
                    LeftGroupVisibility[i] = visibilities[i];
                else
                    RightGroupVisibility[i] = visibilities[i];
            }
        }

        public void SetAlwaysVisible()
        {
            for (int i = 0; i < RightGroupVisibility.Length; i++)
            {
                LeftGroupVisibility[i] = RightGroupVisibility[i] = true;
            }
        }
    }

    public class SettingsGroupParameterModel : IParameterModel
    {
        public string Name { get; set; }

        public BasicParameterModel GroupSelector { get; set; }

        public BasicParameterModel GroupCount { get; set; }

        public IList<BasicParameterModel> Parameters { get; set; }
        public IList<SGParameterVisibility> ParametersVisibility { get; set; }

        private string GroupCountStringValue
        {
            get
            {
                // GroupCount must be non-null here. Only a right-only GroupCount reads
                // RightValues, while Both or Left read LeftValues.
                if (GroupCount.Occurance == ComparisonParameterOccurrence.Right)
                {
                    return GroupCount.RightValues[0];
                }

                return GroupCount.LeftValues[0];
            }
        }

        /// <summary>
        /// True when either side has at least one value, and false for a null GroupCount or null
        /// arrays through the null-conditional chain.
        /// </summary>
        private bool HasGroupValues => GroupCount?.RightValues?.Length > 0 || GroupCount?.LeftValues?.Length > 0;

        public int GroupCountValue
        {
            get
            {
                // Example: a left-only GroupCount with LeftValues { "4" } gives 4, while a value
                // such as "abc" gives 0.
                if (HasGroupValues && int.TryParse(this.GroupCountStringValue, out var count))
                {
                    return count;
                }
                return 0;
            }
        }

        public SettingsGroupParameterModel()
        {
            Parameters = new List<BasicParameterModel>();
            ParametersVisibility = new List<SGParameterVisibility>();
        }

        /// <summary>
        /// A parameter without visibility data counts as visible on both sides, so this returns
        /// false for it.
        /// </summary>
        public bool IsNotVisibleInWholeGroup(string parameterName, int groupNumber)
        {
            return !ContainsLeftVisibleParameters(parameterName, groupNumber) && !ContainsRightVisibleParameters(parameterName, groupNumber);
        }

        public bool ContainsLeftVisibleParameters(string parameterName, int groupNumber)
        {
            SGParameterVisibility visibilities = GetParameterVisibility(parameterName);
            // groupNumber indexes the flag array directly, so it starts at 0 and must stay below
            // the count the entry was built with.
            return visibilities == null ? true : visibilities.LeftGroupVisibility[groupNumber];
        }

        public bool ContainsRightVisibleParameters(string parameterName, int groupNumber)
        {
            SGParameterVisibility visibilities = GetParameterVisibility(parameterName);
            return visibilities == null ? true : visibilities.RightGroupVisibility[groupNumber];
        }

        private SGParameterVisibility GetParameterVisibility(string parameterName)
        {
            // If names repeat, the first entry with the exact name wins; null means no entry
            // matched.
            return ParametersVisibility.FirstOrDefault(p => p.ParameterName == parameterName);
        }
    }
}
