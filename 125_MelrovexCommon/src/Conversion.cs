using System.Globalization;

namespace Melrovex.Common
{
    /// <summary>
    /// Text conversions between the device data and the screen.
    /// </summary>
    public static class Conversion
    {
        /// <summary>
        /// Text of the device data (drawn in the Protura device font) for a Unicode font. The table of
        /// the Protura symbol codes is not known here, so the characters pass unchanged.
        /// </summary>
        public static string MapProturaSymbolsToUnicode(string text)
        {
            return text ?? string.Empty;
        }

        /// <summary>
        /// Number of a value text; a comma counts as the decimal separator as the dot does.
        /// </summary>
        public static double ConvertToDouble(string text)
        {
            return double.Parse(text.Trim().Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Value text with a dot as decimal separator, whatever the culture.
        /// </summary>
        public static string ToDotFormat(double value)
        {
            return value.ToString("R", CultureInfo.InvariantCulture);
        }
    }
}
