namespace Studio.Data.Driver.Iec103.ExtendedPlatform
{
    internal static class StringExtensions
    {
        /// <summary>
        /// True when the text holds a character outside 7-bit ASCII.
        /// </summary>
        public static bool ContainsNonAscii(this string text)
        {
            foreach (char c in text)
            {
                if (c > 127)
                {
                    return true;
                }
            }
            return false;
        }
    }
}
