using System.Text.RegularExpressions;

namespace VelraBex.Infrastructure.Common.Extensions
{
    public static class MatchExtensions
    {
        /// <summary>
        /// The text of a named group, or null when the match failed or the group did not match.
        /// </summary>
        public static string GetMatchValue(this Match match, string groupName)
        {
            var group = match?.Groups[groupName];
            return group != null && group.Success ? group.Value : null;
        }

        /// <summary>
        /// The named group as a number, or -1 when it is missing or not a number.
        /// </summary>
        public static int GetMatchValueInt(this Match match, string groupName)
        {
            return int.TryParse(match.GetMatchValue(groupName), out int value) ? value : -1;
        }
    }
}
