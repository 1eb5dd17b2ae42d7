/*
 * Defaults for writing the report spreadsheet: the built-in "Normal" style and its index 0, a
 * 15-point default row height, a 0.0 default column width, and a 16 by 16 pixel, 96 dpi condition
 * bitmap.
 */
#region ========================================================================= USING =====================================

#endregion

namespace Lorvenia.SettingConverter.Reports.Consts
{
    internal static class ExcelConsts
    {
        public const string NormalStyleName = "Normal";

        public const double DefaultRowHeight = 15.0;
        public const double DefaultColumnWidth = 0.0;

        //  Index 0 for 'Normal' style
        public const uint DefaultStyleIndex = 0;

        //  Bitmap for condition 
        public const int BitmapWidth = 16;
        public const int BitmapHeight = 16;

        public const int BitmapDpiX = 96;
        public const int BitmapDpiY = 96;
    }
}
