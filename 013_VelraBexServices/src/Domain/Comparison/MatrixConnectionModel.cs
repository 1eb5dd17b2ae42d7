/*
 * One input-to-output link in a matrix, recording the connection type seen on each side separately
 * and the matrix type it belongs to.
 */
using VelraBex.Infrastructure.Enums;
using VelraBex.Infrastructure.Enums.Comparison;

namespace VelraBex.Services.Domain.Comparison
{
    public class MatrixConnectionModel
    {
        public string Name { get; set; }
        public MatrixSignalModel Input { get; set; }
        public MatrixSignalModel Output { get; set; }
        public MatrixConnectionType LeftConnectionType { get; set; }
        public MatrixConnectionType RightConnectionType { get; set; }

        public MatrixType MatrixType { get; set; }
    }
}
