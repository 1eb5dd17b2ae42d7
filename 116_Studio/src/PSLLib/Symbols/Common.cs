/*
 * Holds the shared drawing settings and the fixed address tables for symbols. It also holds
 * helpers that move between three kinds of (column, row) address: logic addresses, output
 * addresses and signal-assignment addresses. Two dictionaries keyed by Addr share the same set of
 * output addresses as values, so the output address is the link that joins a logic address to a
 * signal-assignment address. Most lookups store only even rows: the helpers round an odd row down
 * before the lookup and, where they return a signal-assignment or output row, add the 1 back
 * afterwards. Other helpers parse and format the "CCC.RRR" strings used for addresses elsewhere.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using PSLLib;

namespace PSLLib.Symbols
{
    /// <summary>
    /// Marked non-CLS-compliant because the class exposes a public UInt32 field
    /// (INPUT_INVERT_FLAG).
    /// </summary>
    [CLSCompliant(false)]
    public static class Common
    {
        /// <summary>
        /// Grid position used as a dictionary key. It is a struct with no Equals override, so keys
        /// compare by the values of both fields, and a freshly built new Addr(30, 0) finds the
        /// entry created in an initializer.
        /// </summary>
        internal struct Addr
        {
            internal int col;
            internal int row;
            /// <summary>
            /// Argument order is column first, then row, the same order used in every table below.
            /// </summary>
            internal Addr(int c, int r)
            {
                this.col = c;
                this.row = r;
            }
        }

        /// <summary>
        /// Color values shared by symbol drawing; readonly, so they cannot be reassigned after the
        /// type is initialized.
        /// </summary>
        public static readonly Color TransparentColor = Color.Transparent;
        public static readonly Color ForegroundColor = Color.Black;
        public static readonly Color BackgroundColor = Color.White;
        public static readonly Color GreenColor = Color.Green;
        public static readonly Color YellowColor = Color.Yellow;
        public static readonly Color RedColor = Color.Red;
        public static readonly Color NormalStatusColor = Color.White;
        public static readonly Color ReadOnlyStatusColor = Color.LightGray;
        public static readonly Color DefaultLinkColor = Color.Black;
        public static readonly Color SelectedLinkColor = Color.Red;

        public static readonly Color CirclePortColor = Color.Blue;

        /// <summary>
        /// Pen and brushes are single shared GDI+ instances handed to every caller, so disposing or
        /// changing one affects all drawing that uses it.
        /// </summary>
        public static readonly Pen ForegroundPen = new Pen(Color.Black);
        public static readonly SolidBrush ForegroundBrush = new SolidBrush(Color.Black);
        public static readonly SolidBrush BackgroundBrush = new SolidBrush(Color.White);
        public static readonly SolidBrush InputBrush = new SolidBrush(Color.LightGreen);
        public static readonly SolidBrush OutputBrush = new SolidBrush(Color.Red);

        /// <summary>
        /// Both fonts use pixel units, so their size does not follow the display DPI. The last
        /// argument is the GDI character set. These fields are not readonly, so they can be
        /// replaced at run time.
        /// </summary>
        public static Font DefaultSymbolFont = new Font("Tahoma", 9, FontStyle.Regular, GraphicsUnit.Pixel,  (byte)238);
        public static Font DefaultTextFont = new Font("Tahoma", 13, FontStyle.Regular, GraphicsUnit.Pixel, (byte)238);

        /// <summary>
        /// Layout sizes are plain static fields, not const, so other assemblies read their current
        /// value at run time rather than having it compiled in, and they can be changed while
        /// running.
        /// </summary>
        public static int MARGIN_LEFT = 50;
        public static int CONNECTOR_GAP = 28;
        public static int CONNECTOR_LEN = 2;

        public static int GATTER_WIDTH = 18;
        public static int GATTER_MIN_HEIGHT = 26;
        public static int PSL_SHORTVERTICE = 20;

        public static int GATTER_GAP_Y = 12;
        public static int GATTER_GAP_X = 24;
        public static int TIMER_WIDTH = 100;
        public static int TIMER_HEIGHT = 45;

        // Size of a new text box, before it is fitted to its text.
        public static int DefaultTextWidth = 100;
        /// <summary>
        /// DefaultTextWidth and DefaultTextHeight are plain mutable statics like the layout sizes
        /// above.
        /// </summary>
        public static int DefaultTextHeight = 20;

        /// <summary>
        /// Each of these values sets a different single bit, so they can be combined with | and
        /// tested with &amp;.
        /// </summary>
        public static int PROPDLG_OUTPUT = 1;
        public static int PROPDLG_INPUT = 2;
        public static int PROPDLG_FAILSILENTLY = 0x10000000;
        /// <summary>
        /// 0x80000000 is the top bit of a 32-bit value. It does not fit in a positive int, which is
        /// why the field is UInt32.
        /// </summary>
        public static UInt32 INPUT_INVERT_FLAG = 0x80000000;

        /// <summary>
        /// Keys must be unique: the collection initializer calls Add, so a duplicate key would
        /// throw while the type is being initialized.
        /// </summary>
        public static Dictionary<string, string> mSettingsToSwapMap = new Dictionary<string, string>()
        {
            { "LOGIC", "Sig.assig.outp" },
            { "INP",  "Fct. assignm. U" },
            { "F_KEY", "Fct. assignm. F" },
            { "GOOSE", "Input" },
            { "COMM3", "Fct. assignm. rec." }
        };

        #region symbol addresses

        /// <summary>
        /// Maps a logic address to its output address; it holds 128 entries, and keys and values
        /// are each unique. Logic column 30, rows 0..96, then column 31, rows 0..24 (step 4), map
        /// in order to output 42.32..94 (step 2). Logic 30.100..224 maps to 42.180..242, and output
        /// row = 180 + (row - 100) / 2. Logic 45.4..252 maps to 47.(row / 2), and 46.0 maps to
        /// 47.128. Example: 45.100 gives 47.50. Only rows that are multiples of 4 appear as keys.
        /// </summary>
        internal static Dictionary<Addr, Addr> mOutpTimerMap = new Dictionary<Addr, Addr>()
        {
            { new Addr( 30, 0 ), new Addr( 42, 32 ) },
            { new Addr( 30, 4 ), new Addr( 42, 34 ) },
            { new Addr( 30, 8 ), new Addr( 42, 36 ) },
            { new Addr( 30, 12 ), new Addr( 42, 38 ) },
            { new Addr( 30, 16 ), new Addr( 42, 40 ) },
            { new Addr( 30, 20 ), new Addr( 42, 42 ) },
            { new Addr( 30, 24 ), new Addr( 42, 44 ) },
            { new Addr( 30, 28 ), new Addr( 42, 46 ) },
            { new Addr( 30, 32 ), new Addr( 42, 48 ) },
            { new Addr( 30, 36 ), new Addr( 42, 50 ) },
            { new Addr( 30, 40 ), new Addr( 42, 52 ) },
            { new Addr( 30, 44 ), new Addr( 42, 54 ) },
            { new Addr( 30, 48 ), new Addr( 42, 56 ) },
            { new Addr( 30, 52 ), new Addr( 42, 58 ) },
            { new Addr( 30, 56 ), new Addr( 42, 60 ) },
            { new Addr( 30, 60 ), new Addr( 42, 62 ) },
            { new Addr( 30, 64 ), new Addr( 42, 64 ) },
            { new Addr( 30, 68 ), new Addr( 42, 66 ) },
            { new Addr( 30, 72 ), new Addr( 42, 68 ) },
            { new Addr( 30, 76 ), new Addr( 42, 70 ) },
            { new Addr( 30, 80 ), new Addr( 42, 72 ) },
            { new Addr( 30, 84 ), new Addr( 42, 74 ) },
            { new Addr( 30, 88 ), new Addr( 42, 76 ) },
            { new Addr( 30, 92 ), new Addr( 42, 78 ) },
            { new Addr( 30, 96 ), new Addr( 42, 80 ) },
            { new Addr( 31, 0 ), new Addr( 42, 82 ) },
            { new Addr( 31, 4 ), new Addr( 42, 84 ) },
            { new Addr( 31, 8 ), new Addr( 42, 86 ) },
            { new Addr( 31, 12 ), new Addr( 42, 88 ) },
            { new Addr( 31, 16 ), new Addr( 42, 90 ) },
            { new Addr( 31, 20 ), new Addr( 42, 92 ) },
            { new Addr( 31, 24 ), new Addr( 42, 94 ) },
            { new Addr( 30, 100 ), new Addr( 42, 180 ) },
            { new Addr( 30, 104 ), new Addr( 42, 182 ) },
            { new Addr( 30, 108 ), new Addr( 42, 184 ) },
            { new Addr( 30, 112 ), new Addr( 42, 186 ) },
            { new Addr( 30, 116 ), new Addr( 42, 188 ) },
            { new Addr( 30, 120 ), new Addr( 42, 190 ) },
            { new Addr( 30, 124 ), new Addr( 42, 192 ) },
            { new Addr( 30, 128 ), new Addr( 42, 194 ) },
            { new Addr( 30, 132 ), new Addr( 42, 196 ) },
            { new Addr( 30, 136 ), new Addr( 42, 198 ) },
            { new Addr( 30, 140 ), new Addr( 42, 200 ) },
            { new Addr( 30, 144 ), new Addr( 42, 202 ) },
            { new Addr( 30, 148 ), new Addr( 42, 204 ) },
            { new Addr( 30, 152 ), new Addr( 42, 206 ) },
            { new Addr( 30, 156 ), new Addr( 42, 208 ) },
            { new Addr( 30, 160 ), new Addr( 42, 210 ) },
            { new Addr( 30, 164 ), new Addr( 42, 212 ) },
            { new Addr( 30, 168 ), new Addr( 42, 214 ) },
            { new Addr( 30, 172 ), new Addr( 42, 216 ) },
            { new Addr( 30, 176 ), new Addr( 42, 218 ) },
            { new Addr( 30, 180 ), new Addr( 42, 220 ) },
            { new Addr( 30, 184 ), new Addr( 42, 222 ) },
            { new Addr( 30, 188 ), new Addr( 42, 224 ) },
            { new Addr( 30, 192 ), new Addr( 42, 226 ) },
            { new Addr( 30, 196 ), new Addr( 42, 228 ) },
            { new Addr( 30, 200 ), new Addr( 42, 230 ) },
            { new Addr( 30, 204 ), new Addr( 42, 232 ) },
            { new Addr( 30, 208 ), new Addr( 42, 234 ) },
            { new Addr( 30, 212 ), new Addr( 42, 236 ) },
            { new Addr( 30, 216 ), new Addr( 42, 238 ) },
            { new Addr( 30, 220 ), new Addr( 42, 240 ) },
            { new Addr( 30, 224 ), new Addr( 42, 242 ) },

            { new Addr( 46, 0 ), new Addr( 47, 128 ) },
            { new Addr( 45, 4 ), new Addr( 47, 2 ) },
            { new Addr( 45, 8 ), new Addr( 47, 4 ) },
            { new Addr( 45, 12 ), new Addr( 47, 6 ) },
            { new Addr( 45, 16 ), new Addr( 47, 8 ) },
            { new Addr( 45, 20 ), new Addr( 47, 10 ) },
            { new Addr( 45, 24 ), new Addr( 47, 12 ) },
            { new Addr( 45, 28 ), new Addr( 47, 14 ) },
            { new Addr( 45, 32 ), new Addr( 47, 16 ) },
            { new Addr( 45, 36 ), new Addr( 47, 18 ) },
            { new Addr( 45, 40 ), new Addr( 47, 20 ) },
            { new Addr( 45, 44 ), new Addr( 47, 22 ) },
            { new Addr( 45, 48 ), new Addr( 47, 24 ) },
            { new Addr( 45, 52 ), new Addr( 47, 26 ) },
            { new Addr( 45, 56 ), new Addr( 47, 28 ) },
            { new Addr( 45, 60 ), new Addr( 47, 30 ) },
            { new Addr( 45, 64 ), new Addr( 47, 32 ) },
            { new Addr( 45, 68 ), new Addr( 47, 34 ) },
            { new Addr( 45, 72 ), new Addr( 47, 36 ) },
            { new Addr( 45, 76 ), new Addr( 47, 38 ) },
            { new Addr( 45, 80 ), new Addr( 47, 40 ) },
            { new Addr( 45, 84 ), new Addr( 47, 42 ) },
            { new Addr( 45, 88 ), new Addr( 47, 44 ) },
            { new Addr( 45, 92 ), new Addr( 47, 46 ) },
            { new Addr( 45, 96 ), new Addr( 47, 48 ) },
            { new Addr( 45, 100 ), new Addr( 47, 50 ) },
            { new Addr( 45, 104 ), new Addr( 47, 52 ) },
            { new Addr( 45, 108 ), new Addr( 47, 54 ) },
            { new Addr( 45, 112 ), new Addr( 47, 56 ) },
            { new Addr( 45, 116 ), new Addr( 47, 58 ) },
            { new Addr( 45, 120 ), new Addr( 47, 60 ) },
            { new Addr( 45, 124 ), new Addr( 47, 62 ) },
            { new Addr( 45, 128 ), new Addr( 47, 64 ) },
            { new Addr( 45, 132 ), new Addr( 47, 66 ) },
            { new Addr( 45, 136 ), new Addr( 47, 68 ) },
            { new Addr( 45, 140 ), new Addr( 47, 70 ) },
            { new Addr( 45, 144 ), new Addr( 47, 72 ) },
            { new Addr( 45, 148 ), new Addr( 47, 74 ) },
            { new Addr( 45, 152 ), new Addr( 47, 76 ) },
            { new Addr( 45, 156 ), new Addr( 47, 78 ) },
            { new Addr( 45, 160 ), new Addr( 47, 80 ) },
            { new Addr( 45, 164 ), new Addr( 47, 82 ) },
            { new Addr( 45, 168 ), new Addr( 47, 84 ) },
            { new Addr( 45, 172 ), new Addr( 47, 86 ) },
            { new Addr( 45, 176 ), new Addr( 47, 88 ) },
            { new Addr( 45, 180 ), new Addr( 47, 90 ) },
            { new Addr( 45, 184 ), new Addr( 47, 92 ) },
            { new Addr( 45, 188 ), new Addr( 47, 94 ) },
            { new Addr( 45, 192 ), new Addr( 47, 96 ) },
            { new Addr( 45, 196 ), new Addr( 47, 98 ) },
            { new Addr( 45, 200 ), new Addr( 47, 100 ) },
            { new Addr( 45, 204 ), new Addr( 47, 102 ) },
            { new Addr( 45, 208 ), new Addr( 47, 104 ) },
            { new Addr( 45, 212 ), new Addr( 47, 106 ) },
            { new Addr( 45, 216 ), new Addr( 47, 108 ) },
            { new Addr( 45, 220 ), new Addr( 47, 110 ) },
            { new Addr( 45, 224 ), new Addr( 47, 112 ) },
            { new Addr( 45, 228 ), new Addr( 47, 114 ) },
            { new Addr( 45, 232 ), new Addr( 47, 116 ) },
            { new Addr( 45, 236 ), new Addr( 47, 118 ) },
            { new Addr( 45, 240 ), new Addr( 47, 120 ) },
            { new Addr( 45, 244 ), new Addr( 47, 122 ) },
            { new Addr( 45, 248 ), new Addr( 47, 124 ) },
            { new Addr( 45, 252 ), new Addr( 47, 126 ) },
        };

        /// <summary>
        /// Maps an even signal-assignment row to its output address; 128 entries. Column 44, rows
        /// 0..62, maps to output 42.32..94, and rows 64..126 map to 42.180..242, so output row = 32
        /// + row for the first half. Column 48 maps to column 47 with the same row for 2..128, but
        /// row 0 has no entry. The values are the same 128 output addresses used as values in
        /// mOutpTimerMap.
        /// </summary>
        private static readonly Dictionary<Addr, Addr> mSigAssignOutpMap = new Dictionary<Addr, Addr>()
        {
            { new Addr( 44, 0 ), new Addr( 42, 32 )  },
            { new Addr( 44, 2 ), new Addr( 42, 34 ) },
            { new Addr( 44, 4 ), new Addr( 42, 36 ) },
            { new Addr( 44, 6 ), new Addr( 42, 38 ) },
            { new Addr( 44, 8 ), new Addr( 42, 40 ) },
            { new Addr( 44, 10 ), new Addr( 42, 42 ) },
            { new Addr( 44, 12 ), new Addr( 42, 44 ) },
            { new Addr( 44, 14 ), new Addr( 42, 46 ) },
            { new Addr( 44, 16 ), new Addr( 42, 48 ) },
            { new Addr( 44, 18 ), new Addr( 42, 50 ) },
            { new Addr( 44, 20 ), new Addr( 42, 52 ) },
            { new Addr( 44, 22 ), new Addr( 42, 54 ) },
            { new Addr( 44, 24 ), new Addr( 42, 56 ) },
            { new Addr( 44, 26 ), new Addr( 42, 58 ) },
            { new Addr( 44, 28 ), new Addr( 42, 60 ) },
            { new Addr( 44, 30 ), new Addr( 42, 62 ) },
            { new Addr( 44, 32 ), new Addr( 42, 64 ) },
            { new Addr( 44, 34 ), new Addr( 42, 66 ) },
            { new Addr( 44, 36 ), new Addr( 42, 68 ) },
            { new Addr( 44, 38 ), new Addr( 42, 70 ) },
            { new Addr( 44, 40 ), new Addr( 42, 72 ) },
            { new Addr( 44, 42 ), new Addr( 42, 74 ) },
            { new Addr( 44, 44 ), new Addr( 42, 76 ) },
            { new Addr( 44, 46 ), new Addr( 42, 78 ) },
            { new Addr( 44, 48 ), new Addr( 42, 80 ) },
            { new Addr( 44, 50 ), new Addr( 42, 82 ) },
            { new Addr( 44, 52 ), new Addr( 42, 84 ) },
            { new Addr( 44, 54 ), new Addr( 42, 86 ) },
            { new Addr( 44, 56 ), new Addr( 42, 88 ) },
            { new Addr( 44, 58 ), new Addr( 42, 90 ) },
            { new Addr( 44, 60 ), new Addr( 42, 92 ) },
            { new Addr( 44, 62 ), new Addr( 42, 94 ) },
            { new Addr( 44, 64 ), new Addr( 42, 180 ) },
            { new Addr( 44, 66 ), new Addr( 42, 182 ) },
            { new Addr( 44, 68 ), new Addr( 42, 184 ) },
            { new Addr( 44, 70 ), new Addr( 42, 186 ) },
            { new Addr( 44, 72 ), new Addr( 42, 188 ) },
            { new Addr( 44, 74 ), new Addr( 42, 190 ) },
            { new Addr( 44, 76 ), new Addr( 42, 192 ) },
            { new Addr( 44, 78 ), new Addr( 42, 194 ) },
            { new Addr( 44, 80 ), new Addr( 42, 196 ) },
            { new Addr( 44, 82 ), new Addr( 42, 198 ) },
            { new Addr( 44, 84 ), new Addr( 42, 200 ) },
            { new Addr( 44, 86 ), new Addr( 42, 202 ) },
            { new Addr( 44, 88 ), new Addr( 42, 204 ) },
            { new Addr( 44, 90 ), new Addr( 42, 206 ) },
            { new Addr( 44, 92 ), new Addr( 42, 208 ) },
            { new Addr( 44, 94 ), new Addr( 42, 210 ) },
            { new Addr( 44, 96 ), new Addr( 42, 212 ) },
            { new Addr( 44, 98 ), new Addr( 42, 214 ) },
            { new Addr( 44, 100 ), new Addr( 42, 216 ) },
            { new Addr( 44, 102 ), new Addr( 42, 218 ) },
            { new Addr( 44, 104 ), new Addr( 42, 220 ) },
            { new Addr( 44, 106 ), new Addr( 42, 222 ) },
            { new Addr( 44, 108 ), new Addr( 42, 224 ) },
            { new Addr( 44, 110 ), new Addr( 42, 226 ) },
            { new Addr( 44, 112 ), new Addr( 42, 228 ) },
            { new Addr( 44, 114 ), new Addr( 42, 230 ) },
            { new Addr( 44, 116 ), new Addr( 42, 232 ) },
            { new Addr( 44, 118 ), new Addr( 42, 234 ) },
            { new Addr( 44, 120 ), new Addr( 42, 236 ) },
            { new Addr( 44, 122 ), new Addr( 42, 238 ) },
            { new Addr( 44, 124 ), new Addr( 42, 240 ) },
            { new Addr( 44, 126 ), new Addr( 42, 242 ) },

            { new Addr( 48, 128 ), new Addr( 47, 128 ) },
            { new Addr( 48, 2 ), new Addr( 47, 2 ) },
            { new Addr( 48, 4 ), new Addr( 47, 4 ) },
            { new Addr( 48, 6 ), new Addr( 47, 6 ) },
            { new Addr( 48, 8 ), new Addr( 47, 8 ) },
            { new Addr( 48, 10 ), new Addr( 47, 10 ) },
            { new Addr( 48, 12 ), new Addr( 47, 12 ) },
            { new Addr( 48, 14 ), new Addr( 47, 14 ) },
            { new Addr( 48, 16 ), new Addr( 47, 16 ) },
            { new Addr( 48, 18 ), new Addr( 47, 18 ) },
            { new Addr( 48, 20 ), new Addr( 47, 20 ) },
            { new Addr( 48, 22 ), new Addr( 47, 22 ) },
            { new Addr( 48, 24 ), new Addr( 47, 24 ) },
            { new Addr( 48, 26 ), new Addr( 47, 26 ) },
            { new Addr( 48, 28 ), new Addr( 47, 28 ) },
            { new Addr( 48, 30 ), new Addr( 47, 30 ) },
            { new Addr( 48, 32 ), new Addr( 47, 32 ) },
            { new Addr( 48, 34 ), new Addr( 47, 34 ) },
            { new Addr( 48, 36 ), new Addr( 47, 36 ) },
            { new Addr( 48, 38 ), new Addr( 47, 38 ) },
            { new Addr( 48, 40 ), new Addr( 47, 40 ) },
            { new Addr( 48, 42 ), new Addr( 47, 42 ) },
            { new Addr( 48, 44 ), new Addr( 47, 44 ) },
            { new Addr( 48, 46 ), new Addr( 47, 46 ) },
            { new Addr( 48, 48 ), new Addr( 47, 48 ) },
            { new Addr( 48, 50 ), new Addr( 47, 50 ) },
            { new Addr( 48, 52 ), new Addr( 47, 52 ) },
            { new Addr( 48, 54 ), new Addr( 47, 54 ) },
            { new Addr( 48, 56 ), new Addr( 47, 56 ) },
            { new Addr( 48, 58 ), new Addr( 47, 58 ) },
            { new Addr( 48, 60 ), new Addr( 47, 60 ) },
            { new Addr( 48, 62 ), new Addr( 47, 62 ) },
            { new Addr( 48, 64 ), new Addr( 47, 64 ) },
            { new Addr( 48, 66 ), new Addr( 47, 66 ) },
            { new Addr( 48, 68 ), new Addr( 47, 68 ) },
            { new Addr( 48, 70 ), new Addr( 47, 70 ) },
            { new Addr( 48, 72 ), new Addr( 47, 72 ) },
            { new Addr( 48, 74 ), new Addr( 47, 74 ) },
            { new Addr( 48, 76 ), new Addr( 47, 76 ) },
            { new Addr( 48, 78 ), new Addr( 47, 78 ) },
            { new Addr( 48, 80 ), new Addr( 47, 80 ) },
            { new Addr( 48, 82 ), new Addr( 47, 82 ) },
            { new Addr( 48, 84 ), new Addr( 47, 84 ) },
            { new Addr( 48, 86 ), new Addr( 47, 86 ) },
            { new Addr( 48, 88 ), new Addr( 47, 88 ) },
            { new Addr( 48, 90 ), new Addr( 47, 90 ) },
            { new Addr( 48, 92 ), new Addr( 47, 92 ) },
            { new Addr( 48, 94 ), new Addr( 47, 94 ) },
            { new Addr( 48, 96 ), new Addr( 47, 96 ) },
            { new Addr( 48, 98 ), new Addr( 47, 98 ) },
            { new Addr( 48, 100 ), new Addr( 47, 100 ) },
            { new Addr( 48, 102 ), new Addr( 47, 102 ) },
            { new Addr( 48, 104 ), new Addr( 47, 104 ) },
            { new Addr( 48, 106 ), new Addr( 47, 106 ) },
            { new Addr( 48, 108 ), new Addr( 47, 108 ) },
            { new Addr( 48, 110 ), new Addr( 47, 110 ) },
            { new Addr( 48, 112 ), new Addr( 47, 112 ) },
            { new Addr( 48, 114 ), new Addr( 47, 114 ) },
            { new Addr( 48, 116 ), new Addr( 47, 116 ) },
            { new Addr( 48, 118 ), new Addr( 47, 118 ) },
            { new Addr( 48, 120 ), new Addr( 47, 120 ) },
            { new Addr( 48, 122 ), new Addr( 47, 122 ) },
            { new Addr( 48, 124 ), new Addr( 47, 124 ) },
            { new Addr( 48, 126 ), new Addr( 47, 126 ) }
        };

        /// <summary>
        /// Flat list of 128 triples: a logic address, then the even and the odd signal-assignment
        /// rows reached from it through the shared output address. For example, 030.000 maps to
        /// output 42.32, which maps to 044.000, plus 044.001. Triple i starts at index 3 * i. The
        /// strings are in the format produced by FormatAddress.
        /// </summary>
        public static readonly List<string> mSigAssignOutputMap = new List<string>() {
            "030.000",
            "044.000",
            "044.001",

            "030.004",
            "044.002",
            "044.003",

            "030.008",
            "044.004",
            "044.005",

            "030.012",
            "044.006",
            "044.007",

            "030.016",
            "044.008",
            "044.009",

            "030.020",
            "044.010",
            "044.011",

            "030.024",
            "044.012",
            "044.013",

            "030.028",
            "044.014",
            "044.015",

            "030.032",
            "044.016",
            "044.017",

            "030.036",
            "044.018",
            "044.019",

            "030.040",
            "044.020",
            "044.021",

            "030.044",
            "044.022",
            "044.023",

            "030.048",
            "044.024",
            "044.025",

            "030.052",
            "044.026",
            "044.027",

            "030.056",
            "044.028",
            "044.029",

            "030.060",
            "044.030",
            "044.031",

            "030.064",
            "044.032",
            "044.033",

            "030.068",
            "044.034",
            "044.035",

            "030.072",
            "044.036",
            "044.037",

            "030.076",
            "044.038",
            "044.039",

            "030.080",
            "044.040",
            "044.041",

            "030.084",
            "044.042",
            "044.043",

            "030.088",
            "044.044",
            "044.045",

            "030.092",
            "044.046",
            "044.047",

            "030.096",
            "044.048",
            "044.049",

            "031.000",
            "044.050",
            "044.051",

            "031.004",
            "044.052",
            "044.053",

            "031.008",
            "044.054",
            "044.055",

            "031.012",
            "044.056",
            "044.057",

            "031.016",
            "044.058",
            "044.059",

            "031.020",
            "044.060",
            "044.061",

            "031.024",
            "044.062",
            "044.063",
            // page 2
            "030.100",
            "044.064",
            "044.065",

            "030.104",
            "044.066",
            "044.067",

            "030.108",
            "044.068",
            "044.069",

            "030.112",
            "044.070",
            "044.071",

            "030.116",
            "044.072",
            "044.073",

            "030.120",
            "044.074",
            "044.075",

            "030.124",
            "044.076",
            "044.077",

            "030.128",
            "044.078",
            "044.079",

            "030.132",
            "044.080",
            "044.081",

            "030.136",
            "044.082",
            "044.083",

            "030.140",
            "044.084",
            "044.085",

            "030.144",
            "044.086",
            "044.087",

            "030.148",
            "044.088",
            "044.089",

            "030.152",
            "044.090",
            "044.091",

            "030.156",
            "044.092",
            "044.093",

            "030.160",
            "044.094",
            "044.095",

            "030.164",
            "044.096",
            "044.097",

            "030.168",
            "044.098",
            "044.099",

            "030.172",
            "044.100",
            "044.101",

            "030.176",
            "044.102",
            "044.103",

            "030.180",
            "044.104",
            "044.105",

            "030.184",
            "044.106",
            "044.107",

            "030.188",
            "044.108",
            "044.109",

            "030.192",
            "044.110",
            "044.111",

            "030.196",
            "044.112",
            "044.113",

            "030.200",
            "044.114",
            "044.115",

            "030.204",
            "044.116",
            "044.117",

            "030.208",
            "044.118",
            "044.119",

            "030.212",
            "044.120",
            "044.121",

            "030.216",
            "044.122",
            "044.123",

            "030.220",
            "044.124",
            "044.125",

            "030.224",
            "044.126",
            "044.127",

            "046.000",
            "048.128",
            "048.129",

            "045.004",
            "048.002",
            "048.003",

            "045.008",
            "048.004",
            "048.005",

            "045.012",
            "048.006",
            "048.007",

            "045.016",
            "048.008",
            "048.009",

            "045.020",
            "048.010",
            "048.011",

            "045.024",
            "048.012",
            "048.013",

            "045.028",
            "048.014",
            "048.015",

            "045.032",
            "048.016",
            "048.017",

            "045.036",
            "048.018",
            "048.019",

            "045.040",
            "048.020",
            "048.021",

            "045.044",
            "048.022",
            "048.023",

            "045.048",
            "048.024",
            "048.025",

            "045.052",
            "048.026",
            "048.027",

            "045.056",
            "048.028",
            "048.029",

            "045.060",
            "048.030",
            "048.031",

            "045.064",
            "048.032",
            "048.033",

            "045.068",
            "048.034",
            "048.035",

            "045.072",
            "048.036",
            "048.037",

            "045.076",
            "048.038",
            "048.039",

            "045.080",
            "048.040",
            "048.041",

            "045.084",
            "048.042",
            "048.043",

            "045.088",
            "048.044",
            "048.045",

            "045.092",
            "048.046",
            "048.047",

            "045.096",
            "048.048",
            "048.049",

            "045.100",
            "048.050",
            "048.051",

            "045.104",
            "048.052",
            "048.053",

            "045.108",
            "048.054",
            "048.055",

            "045.112",
            "048.056",
            "048.057",

            "045.116",
            "048.058",
            "048.059",

            "045.120",
            "048.060",
            "048.061",

            "045.124",
            "048.062",
            "048.063",

            "045.128",
            "048.064",
            "048.065",

            "045.132",
            "048.066",
            "048.067",

            "045.136",
            "048.068",
            "048.069",

            "045.140",
            "048.070",
            "048.071",

            "045.144",
            "048.072",
            "048.073",

            "045.148",
            "048.074",
            "048.075",

            "045.152",
            "048.076",
            "048.077",

            "045.156",
            "048.078",
            "048.079",

            "045.160",
            "048.080",
            "048.081",

            "045.164",
            "048.082",
            "048.083",

            "045.168",
            "048.084",
            "048.085",

            "045.172",
            "048.086",
            "048.087",

            "045.176",
            "048.088",
            "048.089",

            "045.180",
            "048.090",
            "048.091",

            "045.184",
            "048.092",
            "048.093",

            "045.188",
            "048.094",
            "048.095",

            "045.192",
            "048.096",
            "048.097",

            "045.196",
            "048.098",
            "048.099",

            "045.200",
            "048.100",
            "048.101",

            "045.204",
            "048.102",
            "048.103",

            "045.208",
            "048.104",
            "048.105",

            "045.212",
            "048.106",
            "048.107",

            "045.216",
            "048.108",
            "048.109",

            "045.220",
            "048.110",
            "048.111",

            "045.224",
            "048.112",
            "048.113",

            "045.228",
            "048.114",
            "048.115",

            "045.232",
            "048.116",
            "048.117",

            "045.236",
            "048.118",
            "048.119",

            "045.240",
            "048.120",
            "048.121",

            "045.244",
            "048.122",
            "048.123",

            "045.248",
            "048.124",
            "048.125",

            "045.252",
            "048.126",
            "048.127"
        };

        /// <summary>
        /// Sixty-four addresses in two blocks of 32, each written as groups of four. In the first
        /// block, group g (0..7) holds 034.(51+g), 034.(59+g), 034.(67+g) and 034.(75+g). The
        /// second block's groups list their column 24 and 25 addresses literally, with no common
        /// step.
        /// </summary>
        public static readonly List<string> mFlipFlopLogicMap = new List<string>() {
            "034.051",
            "034.059",
            "034.067",
            "034.075",

            "034.052",
            "034.060",
            "034.068",
            "034.076",

            "034.053",
            "034.061",
            "034.069",
            "034.077",


            "034.054",
            "034.062",
            "034.070",
            "034.078",

            "034.055",
            "034.063",
            "034.071",
            "034.079",

            "034.056",
            "034.064",
            "034.072",
            "034.080",

            "034.057",
            "034.065",
            "034.073",
            "034.081",

            "034.058",
            "034.066",
            "034.074",
            "034.082",


            "024.244",
            "024.252",
            "025.015",
            "025.039",

            "024.245",
            "024.253",
            "025.016",
            "025.040",

            "024.246",
            "024.254",
            "025.017",
            "025.046",

            "024.247",
            "024.255",
            "025.018",
            "025.056",

            "024.248",
            "025.008",
            "025.019",
            "025.058",

            "024.249",
            "025.012",
            "025.024",
            "025.068",

            "024.250",
            "025.013",
            "025.034",
            "025.072",

            "024.251",
            "025.014",
            "025.038",
            "025.073"
        };

        #endregion

        #region helper functions

        /// <summary>
        /// Direct lookup from a logic address to its output address. The key must match exactly: no
        /// odd-row rounding is done, so (30, 1) fails while (31, 8) gives (42, 86).
        /// </summary>
        public static bool GetLogicOutputAddress( int column, int row, out int c, out int r )
        {
            // The -1 outputs are what callers get whenever the method returns false.
            c = -1;
            r = -1;

            Addr addr;
            if ( !mOutpTimerMap.TryGetValue( new Addr( column, row ), out addr ) )
                return false;

            c = addr.col;
            r = addr.row;

            return true;
        }

        /// <summary>
        /// Reverse of GetLogicOutputAddress. It scans every value in mOutpTimerMap for the given
        /// output address, so its cost grows with the table size rather than being a hash lookup.
        /// </summary>
        public static bool GetLogicAddressBasedOnOutput( int outputColumn, int outputRow, out int c, out int r )
        {
            bool success = false;
            c = -1;
            r = -1;
            // Both rows of an output pair lead back to the same logic address. Example: (42, 33)
            // becomes (42, 32), which gives logic (30, 0). A negative odd row such as -3 becomes
            // -4 here, because -3 % 2 is -1, and then matches nothing.
            if ( ( outputRow % 2 ) != 0 )
                --outputRow;

            // Output values in mOutpTimerMap are unique, so this yields zero or one entry, and
            // items[0] is the only possible match.
            var items = ( from x in mOutpTimerMap where x.Value.col == outputColumn && x.Value.row == outputRow select x ).ToList();
            if ( items.Count() > 0 )
            {
                c = items[0].Key.col;
                r = items[0].Key.row;
                success = true;
            }

            return success;
        }

        /// <summary>
        /// Converts a signal-assignment address to an output address and keeps the odd/even
        /// position. The odd row is rounded down for the lookup and the 1 is added back to the
        /// result. Example: (44, 5) looks up (44, 4), gets (42, 36), and returns (42, 37).
        /// </summary>
        public static bool GetOutputAddressBasedOnSigAssign( int sigAssignColumn, int sigAssignRow, out int c, out int r )
        {
            // Parity is recorded before the row is changed, because the change would hide it.
            bool isOdd = ( sigAssignRow % 2 ) != 0;
            c = -1;
            r = -1;
            if ( isOdd )
                --sigAssignRow;

            Addr addr;
            // An even row that is not a key, such as (48, 0) or any column other than 44 or 48,
            // returns false with both outputs still -1.
            if ( !mSigAssignOutpMap.TryGetValue( new Addr( sigAssignColumn, sigAssignRow ), out addr ) )
                return false;

            c = addr.col;
            r = addr.row;
            // The returned output row keeps the caller's parity. Example: (48, 129) looks up (48,
            // 128), gets (47, 128), and returns (47, 129).
            if (isOdd)
                ++r;
            return true;
        }

        /// <summary>
        /// Inverse of GetOutputAddressBasedOnSigAssign. Example: output (42, 37) is rounded to (42,
        /// 36), found under key (44, 4), and returned as (44, 5). It scans every entry because the
        /// map is keyed by the signal-assignment address, not the output address.
        /// </summary>
        public static bool GetSigAssignAddressBasedOnOutput( int outputColumn, int outputRow, out int c, out int r )
        {
            // Parity is recorded before the row is changed, because the change would hide it.
            bool isOdd = ( outputRow % 2 ) != 0;
            bool success = false;
            c = -1;
            r = -1;
            if ( isOdd )
                --outputRow;

            // Output values in mSigAssignOutpMap are unique, so at most one entry can match.
            var items = ( from x in mSigAssignOutpMap where x.Value.col == outputColumn && x.Value.row == outputRow select x ).ToList();
            if ( items.Count() > 0 )
            {
                c = items[0].Key.col;
                r = items[0].Key.row;
                // The odd row is restored only after a match, so a failed lookup still leaves r at
                // -1.
                if ( isOdd )
                    ++r;
                success = true;
            }

            return success;
        }

        /// <summary>
        /// True when the address, with an odd row rounded down, is a key of mSigAssignOutpMap.
        /// Example: (44, 7) checks (44, 6) and returns true, and (48, 129) checks (48, 128) and
        /// returns true.
        /// </summary>
        public static bool IsSignalAssignmentOutput( int col, int row )
        {
            // Both rows of a pair count as signal-assignment outputs, since only the even row is
            // stored.
            if ( ( row % 2 ) != 0 )
                --row;

            Addr addr = new Addr( col, row );
            return mSigAssignOutpMap.ContainsKey( addr );
        }

        /// <summary>
        /// Accepts two forms: "CCC.RRR" as written by FormatAddress, or a plain integer that packs
        /// the column in its low byte and the row in the next byte. On failure the outputs need not
        /// be -1, because a failed int.TryParse writes 0. Callers must test the return value rather
        /// than the values in column and row.
        /// </summary>
        public static bool GetColumnAndRowFromAddress( string address, out int column, out int row )
        {
            bool success = false;
            column = -1;
            row = -1;

            // A null or empty address returns false with both outputs still -1.
            if ( string.IsNullOrEmpty( address ) )
                return false;
            // With no dot present, the whole string must parse as one integer.
            if ( !address.Contains( "." ) )
            {
                int number;
                if ( int.TryParse( address, out number ) )
                {
                    // Only bits 0..15 are used and any higher bits are dropped. Example: "8707" is
                    // 0x2203, which gives column 3 and row 0x22 = 34.
                    column = ( number & 0xff );
                    // The row is bits 8..15 shifted down, so it always falls in 0..255.
                    row = ( ( number & 0xff00 ) >> 8 );
                    success = true;
                }
            }
            else
            {
                // Exactly two parts are required, so "1.2.3" or "5." with an empty part leads to
                // false.
                string[] parts = address.Split( new char[] { '.' } );
                if ( parts.Length == 2 )
                {
                    // The && skips parsing the row when the column fails, which leaves row at -1
                    // but column at 0. If only the row fails, column keeps its parsed value and
                    // row becomes 0.
                    success = int.TryParse( parts[0], out column ) && int.TryParse( parts[1], out row );
                }
            }

            return success;
        }

        /// <summary>
        /// Extension method that reads the column from a "CCC.RRR" string. It does not handle the
        /// packed-integer form that GetColumnAndRowFromAddress accepts. Calling it on a null string
        /// throws from Split.
        /// </summary>
        public static int GetColumn( this string address )
        {
            int c = -1;
            // A string without exactly one dot keeps the -1 result. Example: "123" returns -1 and
            // "030.004" returns 30.
            string[] parts = address.Split( new char[] { '.' } );
            if ( parts.Length == 2 )
            {
                // The return value of TryParse is ignored, so a non-numeric column part such as
                // "ab.5" returns 0, not -1.
                int.TryParse( parts[0], out c );
            }

            return c;
        }

        /// <summary>
        /// Row counterpart of GetColumn with the same rules: -1 when there are not exactly two
        /// parts, and 0 when the row part does not parse. Example: "045.252" returns 252.
        /// </summary>
        public static int GetRow( this string address )
        {
            int r = -1;
            string[] parts = address.Split( new char[] { '.' } );
            if ( parts.Length == 2 )
            {
                // The second part is parsed as is, so "030.0x4" returns 0.
                int.TryParse( parts[1], out r );
            }

            return r;
        }

        /// <summary>
        /// Pads each number to at least three digits, so (30, 4) gives "030.004", which matches the
        /// strings in the lists above. Values of 1000 or more print all their digits, and -1 prints
        /// "-001". The result is read back by GetColumnAndRowFromAddress, GetColumn and GetRow.
        /// </summary>
        public static string FormatAddress( int col, int row )
        {
            return string.Format( "{0:D3}.{1:D3}", col, row );
        }

        #endregion
    }
}
