/*
 * Names a matrix signal and gives its unlatched index and bit index.
 */
namespace VelraBex.Services.Domain.Synchronization.Matrix
{
    public class MatrixSignalInformation
    {
        public string SignalName { get; set; }
        public int UnlatchedIndex { get; set; }
        public int BitIndex { get; set; }
    }
}
