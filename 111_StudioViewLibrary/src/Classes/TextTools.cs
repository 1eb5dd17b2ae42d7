/*
 * Static text helpers for the UI. CheckElementName checks a proposed element name against
 * file-name rules and returns a localized error message, or an empty string when the name passes.
 * CharsAsString builds the list of forbidden characters shown in that message. SetupLinkLabel
 * turns "<a>…</a>" markup into clickable ranges of a LinkLabel. The private constructor prevents
 * creating instances.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.IO;
using Melrovex.Globalization;
using System.Globalization;

namespace Studio.View.Library.Classes
{
    public sealed class TextTools
    {
        const string MarkLinkBegin = "<a>";
        const string MarkLinkEnd = "</a>";

        private TextTools()
        {
        }

        /// <summary>
        /// Keeps only visible characters, each followed by a space, then trims the trailing space;
        /// for example {'a', '\t', 'b'} gives "a b", because the tab is dropped.
        /// </summary>
        public static string CharsAsString(char[] chars)
        {
            StringBuilder sb = new StringBuilder();

            foreach (char c in chars)
            {
                if (!char.IsWhiteSpace(c) && !char.IsControl(c))
                {
                    sb.Append(c.ToString());
                    sb.Append(" ");
                }
            }

            return sb.ToString().Trim();
        }

        /// <summary>
        /// The checks run in order and the first one that fails supplies the message, so callers
        /// should treat only an empty result as valid.
        /// </summary>
        public static string CheckElementName(string name)
        {
            // Null short-circuits before Trim is called; the second test catches names that
            // contain only whitespace.
            if ((string.IsNullOrEmpty(name)) || (string.IsNullOrEmpty(name.Trim())))
            {
                return LanguageResources.GetString("ThisFieldCannotBeEmpty");
            }

            // Leading spaces are ignored here, so " .x" is rejected too.
            if (name.Trim().StartsWith("."))
            {
                return LanguageResources.GetString("ThisFieldCannotStartWithDot");
            }

            char[] invalid = Path.GetInvalidFileNameChars();
            if (name.IndexOfAny(invalid) > -1)
            {
                return string.Format(CultureInfo.InvariantCulture,
                    "{0} - {1}: {2}",
                    name, LanguageResources.GetString("ThisNameCannotContainAnyOfTheFollowingCharacters"),
                    CharsAsString(invalid));
            }

            if (string.IsNullOrEmpty(name.Replace('.', ' ').Trim()))
            {
                return string.Format(CultureInfo.InvariantCulture, "{0}", LanguageResources.GetString("IncorrectName"));
            }

            return string.Empty;
        }

        /// <summary>
        /// Markers are removed as they are found, so each link's offsets refer to the final
        /// displayed text. Example: "Go &lt;a&gt;here&lt;/a&gt; now" gives begin 3, then the text
        /// "Go here&lt;/a&gt; now" gives end 7, then the text "Go here now" gets a link at 3 with
        /// length 4.
        /// </summary>
        public static void SetupLinkLabel(LinkLabel label, string text)
        {
            if (label == null)
            {
                return;
            }

            // Links from a previous call would otherwise stay attached to the new text.
            label.Links.Clear();

            StringBuilder sb = new StringBuilder(text);
            int begin = -1;
            int end = -1;
            while (sb.ToString().Contains(MarkLinkBegin))
            {
                begin = sb.ToString().IndexOf(MarkLinkBegin);
                if (begin >=0)
                {
                    sb.Remove(begin, MarkLinkBegin.Length);
                }
                // The end marker is searched for after the opening marker is removed, so end minus
                // begin is the length of the link text.
                end = sb.ToString().IndexOf(MarkLinkEnd);
                if (end >= 0)
                {
                    sb.Remove(end, MarkLinkEnd.Length);
                }

                if ((begin >= 0) && (end >= 0))
                {
                    label.Links.Add(begin, end - begin);
                }

                begin = -1;
                end = -1;
            }
            
            label.Text = sb.ToString();
        }
    }
}
