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
    }
}
