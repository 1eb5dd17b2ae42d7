/*
 * Output matrix signal that adds a set number and a latched index.
 */
namespace VelraBex.Services.Domain.Synchronization.Matrix
{
    public class OutputMatrixSignalInformation: MatrixSignalInformation
    {
        public int SetNumber { get; set; }
        public int LatchedIndex { get; set; }
    }
}
