/*
 * Helpers for a line-based text protocol. A complete response starts with the echoed command and
 * ends with the "> " end mark. Spontaneous messages are lines beginning "**  " (two asterisks, two
 * spaces), and errors are the text after the "!!  #Error: " prefix. The methods log, strip or
 * extract these parts from received text.
 */
using System;
using System.Text.RegularExpressions;
using System.Collections.Generic;
using VelraBex.Infrastructure.Enums;

namespace VelraBex.Common.Utils
{
    public class FrameHelper
    {
        /// <summary>
        /// A match runs from the asterisks to the end of that line and includes its line break.
        /// </summary>
        private static readonly string SpontaneousMessageAfterEndMarkPattern = @"> \*\*  .+[\n\r]";
        private static readonly string SpontaneousMessagePattern = @"\*\*  .+[\n\r]";


        public static readonly string NackPrefix = "!!  #Error: ";
        public static readonly string NackErrorPattern = @"\!{2}  #Error: (?<errorMessage>.*)(?=($|\r\n|\r|\n))";

        public static string RemoveSpontaneousMessageAfterEndMark(string msg, int endMarkIndex, out string spontaneousMsg)
        {
            spontaneousMsg = null;
            var regex = new Regex(SpontaneousMessageAfterEndMarkPattern);
            var matches = regex.Matches(msg);
            foreach (Match match in matches)
            {
                if (match.Index == endMarkIndex)
                {
                    // The two characters of "> " are kept, so only the spontaneous line after the
                    // end mark is cut out and handed back. For example, "ok\n> **  alarm\n" with
                    // endMarkIndex 3 returns "ok\n> " and sets spontaneousMsg to "**  alarm\n".
                    spontaneousMsg = msg.Substring(endMarkIndex + 2, match.Length - 2);
                    return msg.Remove(endMarkIndex + 2, match.Length - 2);
                }
            }
            return msg;
        }

        public static void FindSpontaneousMessage(string msg)
        {
            var regex = new Regex(SpontaneousMessagePattern);

            var matches = regex.Matches(msg);
            foreach (Match match in matches)
            {
                EPLogger.Current.Debug(LogPrefix.ReceiveLog, "FindSpontaneousMessage: " + match.Value);
            }
        }

        public static string RemoveAllSpontaneousMessages(string msg)
        {
            var regex = new Regex(SpontaneousMessagePattern);
            // This also strips lines that follow an end mark, leaving the "> " itself in place.
            msg = regex.Replace(msg, string.Empty);
            
            return msg;
        }

        public static bool IsCompleteResponse(string text, string command)
        {
            return (StartWithEchoCommand(text, command) && EndsWithEndMarker(text));
        }

        public static string GetErrorMessage(string text)
        {
            Regex re = new Regex(NackErrorPattern);
            Match match = re.Match(text);

            if (match.Success)
            {
                // Only the first error line is read, and its text stops before the line break.
                return match.Groups["errorMessage"].Value;
            }
            
            return string.Empty;
        }

        /// <summary>
        /// Any trailing character after "&gt; ", such as a line break, makes the response count as
        /// incomplete.
        /// </summary>
        private static bool EndsWithEndMarker(string text)
        {
            return text.EndsWith("> ");
        }

        public static bool StartWithEchoCommand(string text, string command)
        {
            return text.StartsWith(command);
        }
    }
}
