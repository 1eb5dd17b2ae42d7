/*
 * Holds one compared parameter's left and right values together with display, typing, range and
 * read-only metadata.
 */
using VelraBex.Infrastructure.Enums;
using VelraBex.Infrastructure.Enums.Comparison;

namespace VelraBex.Services.Domain.Comparison
{
    public class BasicParameterModel : IParameterModel
    {
        public string Name { get; set; }
        public string DisplayName { get; set; }
        
        public string ToolTip { get; set; }

        public string[] LeftValues { get; set; }

        /// <summary>
        /// GroupModel and LogicGroupModel compare PrimaryLeftValues with PrimaryRightValues, not
        /// LeftValues with RightValues.
        /// </summary>
        public string[] PrimaryLeftValues { get; set; }
        public bool[] LeftBoolValues { get; set; }
        public string[] RightValues { get; set; }

        public string[] PrimaryRightValues { get; set; }
        public bool[] RightBoolValues { get; set; }
        public ComparisonParameterType Type { get; set; }
        /// <summary>
        /// Occurance drives the group checks: Both values are compared, while Left or Right marks a
        /// parameter found on one side only.
        /// </summary>
        public ComparisonParameterOccurrence Occurance { get; set; }
        public int Length { get; set; }
        public bool IsReadOnly { get; set; }
        public bool IsNumber { get; set; }
        public RangeType RangeType { get; set; }
    }
}
