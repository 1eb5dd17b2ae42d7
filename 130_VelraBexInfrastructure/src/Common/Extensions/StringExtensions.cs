using System;
using System.Collections.Generic;
using System.Linq;

namespace VelraBex.Infrastructure.Common.Extensions
{
    public static class StringExtensions
    {
        public static bool ContainsIgnoreCase(this string text, string value)
        {
            return text != null && value != null && text.IndexOf(value, StringComparison.OrdinalIgnoreCase) >= 0;
        }

        public static bool ContainsIgnoreCase(this IEnumerable<string> items, string value)
        {
            return items != null && items.Any(i => string.Equals(i, value, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// An index as the device writes it in list rows: at least three digits, zero padded.
        /// </summary>
        public static string ToLeftPadIndex(this int index) => index.ToString().PadLeft(3, '0');
    }
}
