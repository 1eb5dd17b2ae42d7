/*
 * Immutable link between one matrix input and one LED matrix output, with its connection type, all
 * fixed at construction.
 */
namespace Lorvenia.SettingConverter.SettingFiles.Matrices
{
    public class VampsetLedMatrixConnection
    {
        public VampsetMatrixInput Input { get; }
        public VampsetLedMatrixOutput Output { get; }
        public MatrixConnectionType Type { get; }

        public VampsetLedMatrixConnection(VampsetMatrixInput input, VampsetLedMatrixOutput output, MatrixConnectionType type)
        {
            Input = input;
            Output = output;
            Type = type;
        }
    }
}
