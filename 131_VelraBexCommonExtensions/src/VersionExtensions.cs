using System;
using System.Text.RegularExpressions;

namespace VelraBex.Common.Extensions
{
    public static class VersionExtensions
    {
        /// <summary>
        /// The first dotted version number in the text ("WinPcap 4.1.3" gives 4.1.3), or null.
        /// </summary>
        public static Version GetVersionFromString(this string text)
        {
            var match = Regex.Match(text ?? string.Empty, @"\d+(\.\d+){1,3}");
            return match.Success && Version.TryParse(match.Value, out var version) ? version : null;
        }
    }
}
