/*
 * One matrix connection to synchronize, naming the input and output signals, the connection type
 * to apply, its matrix type and its group name.
 */
using VelraBex.Infrastructure.Enums;
using VelraBex.Infrastructure.Enums.Comparison;

namespace VelraBex.Services.Domain.Synchronization
{
    public class SynchronizedMatrixParameter: SynchronizedParameter
    {
        public SynchronizedMatrixParameter(string name) : base(name)
        {
        }

        public MatrixType MatrixType { get; set; }
        public string InputSignalName { get; set; }
        public string OutputSignalName { get; set; }
        public MatrixConnectionType ConnectionType { get; set; }
        public string GroupName { get; set; }
    }
}
