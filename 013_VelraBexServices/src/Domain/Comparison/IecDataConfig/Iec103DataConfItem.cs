/*
 * One compared entry of an IEC 103 data configuration, pairing the left and right row models and
 * their values with a marker for the side or sides where the entry occurs.
 */
using VelraBex.Infrastructure.Enums.Comparison;

namespace VelraBex.Services.Domain.Comparison.IecDataConfig
{
    public class Iec103DataConfItem
    {
        public int Index { get; set; }

        public ComparisonParameterOccurrence Occurrence { get; set; }

        public string LeftValue { get; set; }

        public string RightValue { get; set; }

        public Iec103DataConfRowModel LeftModel { get; set; }

        public Iec103DataConfRowModel RightModel { get; set; }
    }
}
