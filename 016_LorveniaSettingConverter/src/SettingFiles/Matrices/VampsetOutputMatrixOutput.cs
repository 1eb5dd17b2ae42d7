/*
 * One output of the output matrix: a file parameter, the positions of its unlatched and latched
 * values, and a bit number. The constructor maps valueIndex through two parallel tables. For
 * example, valueIndex 2 gives UnlatchedValueIndex 11 and LatchedValueIndex 12, and any index
 * outside 0 to 4 throws IndexOutOfRangeException.
 */
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.SettingFiles.Matrices;

namespace Lorvenia.SettingConverter.SettingFiles.Matrices
{
    public class VampsetOutputMatrixOutput
    {
        private static readonly int[] OMC_for_OM_Unlatched = new []
        {
            1,
            0,
            11,
            14,
            17
        };

        private static readonly int[] OMC_for_OM_Latched = new[]
        {
            3,
            2,
            12,
            15,
            18
        };

        public VampsetFileParameter Setting { get; }
        public int UnlatchedValueIndex { get; }
        public int LatchedValueIndex { get; }
        public int ValueBit { get; }

        public VampsetOutputMatrixOutput(VampsetFileParameter setting, int valueIndex, int valueBit)
        {
            Setting = setting;
            UnlatchedValueIndex = OMC_for_OM_Unlatched[valueIndex];
            LatchedValueIndex = OMC_for_OM_Latched[valueIndex];
            ValueBit = valueBit;
        }
    }
}
