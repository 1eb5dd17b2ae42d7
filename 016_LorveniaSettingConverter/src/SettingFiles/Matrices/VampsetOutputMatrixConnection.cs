/*
 * Immutable link created by VampsetOutputMatrix.AddConnection once both ends are found: the input,
 * the output entry and the connection type, fixed at construction.
 */
namespace Lorvenia.SettingConverter.SettingFiles.Matrices
{
    public class VampsetOutputMatrixConnection
    {
        public VampsetMatrixInput Input { get; }
        public VampsetOutputMatrixOutput Output { get; }
        public MatrixConnectionType Type { get; }

        public VampsetOutputMatrixConnection(VampsetMatrixInput input, VampsetOutputMatrixOutput output, MatrixConnectionType type)
        {
            Input = input;
            Output = output;
            Type = type;
        }
    }
}
