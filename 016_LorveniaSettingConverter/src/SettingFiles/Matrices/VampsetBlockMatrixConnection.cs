namespace Lorvenia.SettingConverter.SettingFiles.Matrices
{
    /// <summary>
    /// Defines a connection in a block modulation matrix.
    /// </summary>
    public class VampsetBlockMatrixConnection
    {
        /// <summary>
        /// The index of the input.
        /// </summary>
        public int InputIndex { get; }

        /// <summary>
        /// The index of the output.
        /// </summary>
        public int OutputIndex { get; }

        /// <summary>
        /// The type of the connection.
        /// </summary>
        public MatrixConnectionType Type { get; }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="inputIndex">The index of the input.</param>
        /// <param name="outputIndex">The index of the ouput.</param>
        /// <param name="type">The type of the connection.</param>
        public VampsetBlockMatrixConnection(int inputIndex, int outputIndex, MatrixConnectionType type)
        {
            // Indexes point into the owning block matrix's input and output lists.
            InputIndex = inputIndex;
            OutputIndex = outputIndex;
            Type = type;
        }
    }
}
