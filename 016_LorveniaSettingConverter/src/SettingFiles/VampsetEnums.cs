/*
 * Numeric codes and index layouts for the logic and output-matrix data of setting files. DBLMatrix
 * holds codes whose high byte is 0xFF, and the other enums name fixed index positions. VSIndex
 * derives its later positions from LOGIC_OUTPUT_COUNT and LOGIC_REDIRECT_COUNT, so changing either
 * count shifts FirstRedirectOMC and FirstLogInfo.
 */
#region ========================================================================= USING =====================================
#endregion

#region ========================================================================= SETTINGS ==================================
#endregion

namespace Lorvenia.SettingConverter.SettingFiles
{
    public static class VampsetEnums
    {
        #region CONSTS
        public const int LOGIC_OUTPUT_COUNT = 20;
        public const int LOGIC_REDIRECT_COUNT = 20;
        public const int LOGIC_INFO_COUNT = 31;

        /// <summary>
        /// Masking keeps the high byte, and every DBLMatrix value gives 0xFF00; for example, 0xFF0B
        /// &amp; 0xFF00 = 0xFF00.
        /// </summary>
        public const int LMATRIX_CODE_MASK = 0xFF00;
        /// <summary>
        /// 0x010000 is 65536, one above the largest 16-bit code. 0x0100 is 256, the distance
        /// between successive high-byte blocks.
        /// </summary>
        public const int LMATRIX_CODE_MASK_MAX = 0x010000;
        public const int LMATRIX_CODE_MASK_SPACE = 0x0100;
        /// <summary>
        /// 0x80000100 is 2147483904, which is above int.MaxValue, so this constant has to be a
        /// uint.
        /// </summary>
        public const uint LMATRIX_LIMIT_MAX = 0x80000100;
        #endregion

        public enum DBLMatrix
        {
            BLOCK_START = 0xFF01,
            LOGIC_END = 0xFF02,
            /// <summary>
            /// FIRST_FUN and LAST_FUN share values with FUN_AND and FUN_INVOR. They bound the ten
            /// function codes 0xFF0A to 0xFF13, so a code c is a function code when FIRST_FUN &lt;=
            /// c &lt;= LAST_FUN.
            /// </summary>
            FIRST_FUN = 0xFF0A,
            LAST_FUN = 0xFF13,
            FUN_AND = 0xFF0A,
            FUN_OR = 0xFF0B,
            FUN_RS = 0xFF0C,
            FUN_CTU = 0xFF0D,
            FUN_RS_D = 0xFF0E,
            FUN_XOR = 0xFF0F,
            FUN_ORAND = 0xFF10,
            FUN_ANDOR = 0xFF11,
            FUN_INVAND = 0xFF12,
            FUN_INVOR = 0xFF13
        }

        /// <summary>
        /// Positions 0 to 2 are fixed, and LED descriptions begin at position 3.
        /// </summary>
        public enum LedNamesIndex
        {
            Literal = 0,
            LedDescriptions = 1,
            ColumnName = 2,
            FirstLedDescription = 3
        }

        /// <summary>
        /// Positions run contiguously from 0 to 24 without gaps.
        /// </summary>
        public enum OMCIndex
        {
            CONNECTED_LEDS = 0,
            CONNECTED_RELAYS = 1,
            LATCHED_LEDS = 2,
            LATCHED_RELAYS = 3,
            CONNECTED_STAGES_LOW = 4,
            CONNECTED_STAGES_HIGH = 5,
            AR_CONNECTIONS = 6,
            LOGIC_CONNECTIONS = 7,
            CONNECTED_STAGES2_LOW = 8,
            CONNECTED_STAGES2_HIGH = 9,
            LOGIC_CONNECTIONS_MSB16 = 10,
            CONNECTED_FLEX_RELAYS = 11,
            LATCHED_FLEX_RELAYS = 12,
            CONNECTED_3XX_RED_LEDS = 13,
            CONNECTED_3XX_RELAYS = 14,
            LATCHED_3XX_RELAYS = 15,
            OBJECT6 = 16,
            CONNECTED_VO20_VO7 = 17,
            LATCHED_VO20_VO7 = 18,
            LOGIC_CONNECTIONS_MSB32 = 19,
            LOGIC_CONNECTIONS_MSB48 = 20,
            LOGIC_CONNECTIONS_MSB64 = 21,
            LOGIC_CONNECTIONS_MSB80 = 22,
            LOGIC_CONNECTIONS_MSB96 = 23,
            LOGIC_CONNECTIONS_MSB112 = 24,
        }

        /// <summary>
        /// Positions 0 to 3 are fixed entries, and OMC entries begin at 4.
        /// </summary>
        public enum OMIndex
        {
            ResetLatches = 0,
            ExistingRelaysAndLeds = 1,
            RelaysAndLedsList = 2,
            BStagesIdList = 3,
            FirstOMC = 4
        }

        public enum VSIndex
        {
            LogicLiteral = 0,
            OutputMatrix = 1,
            LMatrix = 2,
            State_LMatrix = 3,
            FirstOMC = 4,
            /// <summary>
            /// With 20 logic outputs and 20 redirects, FirstRedirectOMC is 4 + 20 = 24 and
            /// FirstLogInfo is 24 + 20 = 44.
            /// </summary>
            FirstRedirectOMC = FirstOMC + LOGIC_OUTPUT_COUNT,
            FirstLogInfo = FirstRedirectOMC + LOGIC_REDIRECT_COUNT,
        }
    }
}
