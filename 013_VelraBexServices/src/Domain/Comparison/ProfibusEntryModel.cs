/*
 * One row of a Profibus table, keyed by its offset string, with the left and right cell values and
 * the side or sides where the row occurs.
 */
using DataModel.G5;
using VelraBex.Infrastructure.Enums.Comparison;

namespace VelraBex.Services.Domain.Comparison
{
    public class ProfibusEntryModel 
    {
        public ProfibusEntryModel(string offset)
        {
            Offset = offset;
        }

        public string Offset { get; set; }
        public string[] LeftValues { get; set; }
        public string[] RightValues { get; set; }
        public ComparisonParameterOccurrence Occurance { get; set; }

        /// <summary>
        /// Call after both arrays are assigned. The arrays are changed in place, so every holder of
        /// the same array sees the dashes, and null arrays are skipped.
        /// </summary>
        public void ReplaceEmptyValues()
        {
            RemoveEmptyValues(LeftValues);
            RemoveEmptyValues(RightValues);
        }

        private void RemoveEmptyValues(string[] values)
        {
            if (values != null)
            {
                for (int i = 0; i < values.Length; i++)
                {
                    if (string.IsNullOrEmpty(values[i]))
                    {
                        // Null or empty cells become a dash; for example, { "3", "", null } turns
                        // into { "3", "-", "-" }.
                        values[i] = "-";
                    }
                }

            }
        }
    }
}
