/*
 * Groups numeric limits: sentinel indices, per-zone value counts, and maximum busbar, link,
 * tie-group and feeder counts. These maxima differ by model and box mode.
 */
namespace MelbeZo.Globals
{
    public static class CONSTS
    {
        /// <summary>
        /// Both invalid-index constants are -1, below any valid zero-based index.
        /// </summary>
        public const int INVALID_GROUP_TYPE_INDEX = -1;
        public const int ARRAY_OFFSET = 1;
        public const int INVALID_INDEX_VALUE = -1;
    }

    public static class ZONE_CONSTS
    {
        public const int NO_OF_BIAS_VALUES_PER_ZONE = 3; // Zone 1 to Zone 3
        public const int NO_OF_DIFF_VALUES_PER_ZONE = 3; // Zone 1 to Zone 3
        /// <summary>
        /// Evaluates at compile time to 3 + 3 = 6.
        /// </summary>
        public const int NO_OF_BIAS_AND_DIFF_VALUES_PER_ZONE =
                NO_OF_BIAS_VALUES_PER_ZONE + NO_OF_DIFF_VALUES_PER_ZONE; // Zone 1 to Zone 3
        public const int NO_OF_VOLT_VALUES_PER_ZONE = 4; // For Zone 1 to Zone 4
    }

    public static class BB_CONSTS
    {
        public const int MAX_NO_OF_BB_IN_A_SCHEME_P746_1K = 2;
        /// <summary>
        /// Models 1M and 2M allow twice the busbars of 1K (4 against 2).
        /// </summary>
        public const int MAX_NO_OF_BB_IN_A_SCHEME_P746_1M_AND_P746_2M = 4;
        public const int MAX_NO_OF_BB_LINKS_IN_A_SCHEME_P746_1K = 2; // 1 Bus1+2 & 1 Bus3+4 
        public const int MAX_NO_OF_BB_LINKS_IN_A_SCHEME_P746_1M_AND_P746_2M = 12; // Withoul GI and We have 3 phases
        public const int MIN_NO_OF_BB_FOR_A_SCHEME = 1;
        public const int NO_OF_LABEL_NODES_IN_BB = 1;
        public const int MAX_NO_OF_BB_TYPES = 2; // Type 1 & Type 2
    }

    public static class TG_CONSTS
    {
        public const int MAX_NO_OF_TGRPS_IN_A_SCHEME_P746_1K = 1;
        public const int MAX_NO_OF_TGRPS_IN_A_SCHEME_P746_1M_AND_P746_2M = 6;
        public const int INDEX_LAST_BB_GRP_WITHOUT_CT = 2; // Bus3+4
    }

    public static class FG_CONSTS
    {
        public const int MAX_NO_OF_FEEDERS_P746_1K_AND_P746_1M_ONE_BOX_MODE = 6;
        public const int MAX_NO_OF_FEEDERS_P746_2M_ONE_BOX_MODE = 7;
        public const int NO_OF_VALUES_PER_FEEDER_IN_ONE_BOX_MODE = 4;

        /// <summary>
        /// Three-box maxima are three times the one-box ones: 6 × 3 = 18 and 7 × 3 = 21.
        /// </summary>
        public const int MAX_NO_OF_FEEDERS_P746_1K_AND_P746_1M_3_BOX_MODE = 18;
        public const int MAX_NO_OF_FEEDERS_P746_2M_3_BOX_MODE = 21;

        public const int MAX_NO_OF_FDR_GRP_TYPES = 16;
    }
}
