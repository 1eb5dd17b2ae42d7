/*
 * Holds mutable static cell values for box modes, phases and zones, plus a model-number prefix.
 * None has an initialiser, so the numbers start at zero and the prefix at null.
 */
namespace MelbeZo.Globals
{
    public static class CELL_VALUES
    {
        public static ushort ONE_BOX_MODE;
        public static ushort THREE_BOX_MODE;

        public static ushort PHASE_A;
        public static ushort PHASE_B;
        public static ushort PHASE_C;

        public static ushort ZONE_1;
        public static ushort ZONE_2;
        public static ushort ZONE_3;
        public static ushort ZONE_4;

        public static string PREFIX_P746_MODEL_NO;
    }
}
