using System;
using System.Globalization;

namespace Melrovex.Common
{
    /// <summary>
    /// Splits a setting value text such as "1.5k" or "200m" into its number ("1.5") and the factor
    /// of its decimal multiplier (1000), given as a prefix letter or as "eN".
    /// </summary>
    public static class MultiplerParser
    {
        private const string Prefixes = "pnumkMGT";

        /// <summary>
        /// Factor of the multiplier at the end of the text; 1 when there is none.
        /// </summary>
        public static double ToDouble(string text)
        {
            string multiplier = GetMultiplier(text);
            if (multiplier.Length == 0)
            {
                return 1.0;
            }
            if (multiplier[0] == 'e' || multiplier[0] == 'E')
            {
                return Math.Pow(10, int.Parse(multiplier.Substring(1), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture));
            }
            return Math.Pow(10, 3 * (Prefixes.IndexOf(multiplier[0]) - 4));
        }

        /// <summary>
        /// The number of the text, without its multiplier.
        /// </summary>
        public static string GetBaseValue(string text)
        {
            string value = text.Trim();
            return value.Substring(0, value.Length - GetMultiplier(value).Length).Trim();
        }

        private static string GetMultiplier(string text)
        {
            string value = text.Trim();
            int e = value.LastIndexOfAny(new[] { 'e', 'E' });
            if (e > 0 && e < value.Length - 1)
            {
                int power;
                if (int.TryParse(value.Substring(e + 1), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, out power))
                {
                    return value.Substring(e);
                }
            }
            if (value.Length > 0 && Prefixes.IndexOf(value[value.Length - 1]) >= 0)
            {
                return value.Substring(value.Length - 1);
            }
            return string.Empty;
        }
    }
}
