/*
 * String helpers that add quotes, wrap a name in XML tags, Pascal-case words split by hyphens or
 * underscores, and handle filter strings split by '|'.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace Lorvenia.Data.Extensions
{
	public static class StringExtensions
	{
		private const string XmlOpenBracketPattern = "<{0}>";
		private const string XmlCloseBracketPattern = "</{0}>";

		public static string AddDoubleQuotes(this string that)
		{
			return '"' + that + '"';
		}

		public static string ToXmlOpenBrackets(this string that)
		{
			return string.Format(XmlOpenBracketPattern, that);
		}
		public static string ToXmlCloseBrackets(this string that)
		{
			return string.Format(XmlCloseBracketPattern, that);
		}

		public static string ToPascalCase(this string s)
		{
			// Example: "my-setting_name" splits into my, setting and name and becomes
			// "MySettingName". Empty pieces from doubled separators are dropped.
			return string.Concat(s.Split(new char[] { '-', '_' }, StringSplitOptions.RemoveEmptyEntries)
			                      .Select((word) => word.Substring(0, 1).ToUpper() + word.Substring(1).ToLower()));
		}

		public static IEnumerable<string> ToFilterEnumerable(this string that)
		{
			// The pattern takes an asterisk, a dot and any three characters, so "*.xml;*.json"
			// yields ".xml" and ".jso". If nothing matches, a single null is yielded.
			const string filterRegex = @"\*\....";
			MatchCollection matches = Regex.Matches(that, filterRegex, RegexOptions.Multiline | RegexOptions.IgnorePatternWhitespace);
			if (matches.Count > 0)
			{
				for (int i = 0; i < matches.Count; i++)
				{
					yield return matches[i].Value.Replace('*'.ToString(), string.Empty);
				}
			}
			else
			{
				yield return null;
			}
		}

		public static string JoinSingleFilterExtensions(this string that, string source)
		{
			string[] currentFilters = that.Split('|');
			string[] newFilters = source.Split('|');
			// Both strings need at least one '|', or indexing [1] throws. Example: "A|*.a" joined
			// with "B|*.b" gives "A,B|*.a;*.b".
			return currentFilters[0] + ',' + newFilters[0] + '|' + currentFilters[1] + ';' + newFilters[1];
		}
	}
}
