using System.Text.RegularExpressions;

namespace Lorvenia.SettingConverter.Tools
{
    public static class StringHelper
    {
        private static readonly Regex SpacesRegex = new Regex(@"\s+", RegexOptions.Compiled);

        /// <summary>
        /// Every run of white space becomes one space, and the ends are trimmed; null stays null.
        /// </summary>
        public static string RemoveRedundantSpaces(this string text)
        {
            return text == null ? null : SpacesRegex.Replace(text, " ").Trim();
        }

        /// <summary>
        /// A whole-text regex for a name with wildcards: '*' stands for any run of characters,
        /// '?' for one; everything else is literal. Null or empty matches anything.
        /// </summary>
        public static string GetRegexPattern(string wildcardText)
        {
            if (string.IsNullOrEmpty(wildcardText))
            {
                return ".*";
            }
            return "^" + Regex.Escape(wildcardText).Replace(@"\*", ".*").Replace(@"\?", ".") + "$";
        }
    }
}
