using System.Drawing;

namespace MelbeZo.Globals
{
    /// <summary>Colours of the live view: phases, protection and zone states.</summary>
    public static class COLORS
    {
        public static readonly Color PHASE_A = Color.Red;
        public static readonly Color PHASE_B = Color.Goldenrod;
        public static readonly Color PHASE_C = Color.Blue;
        public static readonly Color PHASE_N = Color.Black;
        public static readonly Color CT_PRIMARY = Color.DarkGreen;
        public static readonly Color NOT_AVAILABLE = Color.Gray;
        public static readonly Color NO_TRIP = Color.Green;
        public static readonly Color TRIPPED = Color.Red;
        public static readonly Color PROTECTION_OK = Color.Green;
        public static readonly Color PROTECTION_BLOCKED = Color.Red;
        public static readonly Color ZONE_BLOCKED = Color.Red;
        public static readonly Color ZONE_NOT_BLOCKED = Color.Green;
        public static readonly Color ZONE_DIFF_AND_NOT_BLOCKED = Color.Orange;
    }
}
