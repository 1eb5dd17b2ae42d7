namespace Lorvenia.SettingConverter.SettingFiles.Matrices
{
    /// <summary>
    /// Defines a output in a LED modulation matrix.
    /// </summary>
    public class VampsetLedMatrixOutput
    {
        /// <summary>
        /// The setting of the output.
        /// </summary>
        public VampsetFileParameter Setting { get; }

        /// <summary>
        /// The index of the value.
        /// </summary>
        public int ValueIndex { get; }

        /// <summary>
        /// The bit of the value.
        /// </summary>
        public int ValueBit { get; }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="setting">The setting that defines the output.</param>
        /// <param name="valueIndex">The value of the index.</param>
        /// <param name="valueBit">The value of the bit.</param>
        public VampsetLedMatrixOutput(VampsetFileParameter setting, int valueIndex, int valueBit)
        {
            // ValueIndex and ValueBit locate the parameter word and bit that hold this LED's
            // state.
            Setting = setting;
            ValueIndex = valueIndex;
            ValueBit = valueBit;
        }
    }
}
