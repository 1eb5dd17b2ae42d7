/*
 * Signal of a matrix, with display data and the side or sides it occurs on.
 */
using VelraBex.Infrastructure.Enums.Comparison;

namespace VelraBex.Services.Domain.Comparison
{
    public class MatrixSignalModel
    {
        public string Name { get; set; }
        public string DisplayName { get; set; }
        public string ToolTip { get; set; }
        public ComparisonParameterOccurrence Occurance { get; set; }

        /// <summary>
        /// Both counts as present on each side, so a signal with Both is true for ExistInLeft and
        /// ExistInRight alike.
        /// </summary>
        public bool ExistInLeft => Occurance == ComparisonParameterOccurrence.Both || Occurance == ComparisonParameterOccurrence.Left;
        public bool ExistInRight => Occurance == ComparisonParameterOccurrence.Both || Occurance == ComparisonParameterOccurrence.Right;
    }
}
