using System;

namespace Studio.Iec61850Bridge
{
    /// <summary>
    /// class that contains the patterns for Px40, PX30 etc
    /// </summary>
    public class Patterns
    {
        /// <summary>
        /// Pattern for Px30Type
        /// </summary>
        public static string Px30Type
        {
            get
            {
                // The third character is fixed to '3', which matches the family switch in Commons.
                return @"[A-Z][0-9]3[0-9]";
            }
        }
        
        /// <summary>
        /// Pattern for Px30Model
        /// </summary>
        public static string Px30Model
        {
            get
            {
                return @"[0-9]{3}";
            }
        }

        /// <summary>
        /// Pattern for Px30Issue
        /// </summary>
        public static string Px30Issue
        {
            get
            {
                return @"[0-9]{3}";
            }
        }

        /// <summary>
        /// Searches for Px30TypeModelIssue
        /// </summary>
        public static string Px30ModelWithIssue
        {
            get
            {
                // Anchored at the start only, so text after the three-digit issue is ignored.
                return $@"^({Px30Type})\-({Px30Model})\-({Px30Issue})";
            }
        }

        public static string BuildPx30ModelNumber(string type, string model, string softwareVersion)
        {
            // With no version, "000" is used so the device string still matches
            // Px30ModelWithIssue.
            if (string.IsNullOrEmpty(softwareVersion))
            {
                softwareVersion = "000";
            }
            return $@"{type}-{model}-{softwareVersion}";
        }

        /// <summary>
        /// Px40 Model
        /// </summary>
        public static string Px40ModelNumber
        {
            get
            {
                // '?' and '*' are allowed here so template entries can carry wildcards. The '4' at
                // the third position matches the family switch in Commons.
                return @"^[A-Z][0-9]4[A-Z0-9\?\*]+";
            }
        }

        /// <summary>
        /// IssueRange
        /// </summary>
        public static string Px40ModelWithIssue
        {
            get
            {
                // Two capture groups: the model text and the issue range in parentheses. Spaces
                // before the parenthesis are allowed.
                return $@"^({Px40ModelNumber}) *\(({Px40IssueRange})\)";
            }
        }

        /// <summary>
        /// Returns the pattern for the Px40IssueLetter
        /// </summary>
        public static string Px40IssueLetter
        {
            get
            {
                return @"[A-Z]{1,2}";
            }
        }

        /// <summary>
        /// Returns the pattern for Px40IssueRangeWithLetters.
        /// </summary>
        public static string Px40IssueRangeWithLetters
        {
            get
            {
                return $"{Px40IssueLetter}|{Px40IssueLetter}\\-{Px40IssueLetter}";
            }
        }

        /// <summary>
        /// Returns the pattern for Px40IssueRangeWithLettersOnly.
        /// </summary>
        public static string Px40IssueRangeWithLettersOnly
        {
            get
            {
                return $"^({Px40IssueLetter})$|^({Px40IssueLetter})\\-({Px40IssueLetter})$";
            }
        }

        /// <summary>
        /// Returns the pattern for the Px40IssueNumber
        /// </summary>
        public static string Px40IssueNumber
        {
            get
            {
                return @"[0-9]{1,2}";
            }
        }
       
        /// <summary>
        /// Returns the pattern for Px40IssueRangeWithNumbers.
        /// </summary>
        public static string Px40IssueRangeWithNumbers
        {
            get
            {
                return $"{Px40IssueNumber}|{Px40IssueNumber}\\-{Px40IssueNumber}";
            }
        }

        /// <summary>
        /// Returns the pattern for Px40IssueRangeWithNumbersOnly
        /// </summary>
        public static string Px40IssueRangeWithNumbersOnly
        {
            get
            {
                return $"^({Px40IssueNumber})$|^({Px40IssueNumber})\\-({Px40IssueNumber})$";
            }
        }
        
        /// <summary>
        /// pattern for Px40IssueRange
        /// </summary>
        public static string Px40IssueRange
        {
            get
            {
                // Alternation without grouping; the enclosing parentheses in Px40ModelWithIssue
                // bound it.
                return $"{Px40IssueRangeWithLetters}|{Px40IssueRangeWithNumbers}";
            }
        }

        /// <summary>
        /// Returns the pattern for the Px40IssueWithLetter
        /// </summary>
        public static string Px40IssueWithLetter
        {
            get
            {
                return $"({Px40IssueLetter}$)";
            }
        }

        /// <summary>
        /// Returns the pattern for the Px40IssueWithNumber
        /// </summary>
        public static string Px40IssueWithNumber
        {
            get
            {
                // The number must follow a dot at the end of the version. For example, "x.12"
                // gives "12".
                return $"\\.({Px40IssueNumber}$)";
            }
        }

        /// <summary>
        /// Px40 model number with brand (if is the case)
        /// </summary>
        public static string Px40ModelWithIssueBranded
        {
            get
            {
                return $@"^({Px40ModelNumber}) *\(({Px40IssueRangeBranded})\)";
            }
        }
        /// <summary>
        /// Returns the pattern for Px40IssueRangeWithLettersBranded.
        /// </summary>
        public static string Px40IssueRangeWithLettersBranded
        {
            get
            {
                // The leading '|' adds an empty alternative, so "()" also matches the branded
                // model pattern. An empty range then fails every branded range check.
                return $"|{Px40IssueLetter}_A|{Px40IssueLetter}\\-{Px40IssueLetter}_A|{Px40IssueLetter}_S|{Px40IssueLetter}\\-{Px40IssueLetter}_S";
            }
        }

        /// <summary>
        /// Returns the pattern for Px40IssueRangeWithLettersOnlyBranded.
        /// </summary>
        public static string Px40IssueRangeWithLettersOnlyBranded
        {
            get
            {
                return $"^({Px40IssueLetter})_A$|^({Px40IssueLetter})\\-({Px40IssueLetter})_A$|^({Px40IssueLetter})_S$|^({Px40IssueLetter})\\-({Px40IssueLetter})_S$";
            }
        }

        /// <summary>
        /// Returns the pattern for Px40IssueRangeWithNumbersBranded.
        /// </summary>
        public static string Px40IssueRangeWithNumbersBranded
        {
            get
            {
                return $"{Px40IssueNumber}_A|{Px40IssueNumber}\\-{Px40IssueNumber}_A|{Px40IssueNumber}_S|{Px40IssueNumber}\\-{Px40IssueNumber}_S";
            }
        }

        /// <summary>
        /// Returns the pattern for Px40IssueRangeWithNumbersOnlyBranded
        /// </summary>
        public static string Px40IssueRangeWithNumbersOnlyBranded
        {
            get
            {
                return $"^({Px40IssueNumber})_A$|^({Px40IssueNumber})\\-({Px40IssueNumber})_A$|^({Px40IssueNumber})_S$|^({Px40IssueNumber})\\-({Px40IssueNumber})_S$";
            }
        }

        /// <summary>
        /// pattern for Px40IssueRangeBranded
        /// </summary>
        public static string Px40IssueRangeBranded
        {
            get
            {
                return $"{Px40IssueRangeWithLettersBranded}|{Px40IssueRangeWithNumbersBranded}";
            }
        }

        /// <summary>
        /// Returns the pattern for the Px40IssueWithLetter
        /// </summary>
        public static string Px40IssueWithLetterBranded
        {
            get
            {
                return $"({Px40IssueLetter}_A$)|({Px40IssueLetter}_S$)";
            }
        }

        /// <summary>
        /// Returns the pattern for the Px40IssueWithNumber
        /// </summary>
        public static string Px40IssueWithNumberBranded
        {
            get
            {
                // Two groups, one per suffix; exactly one is filled on a match.
                return $"\\.({Px40IssueNumber}_A$)|\\.({Px40IssueNumber}_S$)";
            }
        }

        /// <summary>
        /// Replaces wildcards in modelNumber
        /// </summary>
        /// <param name="modelNumberWithWildcards"></param>
        /// <returns></returns>
        public static string ReplaceWildcardsInPx40ModelNumber(string modelNumberWithWildcards)
        {
            string modelPatternFinal = modelNumberWithWildcards;
            // replace ? by [A-Z0-9\?]
            modelPatternFinal = modelPatternFinal.Replace("?", @"[A-Z0-9\?]");
            // replace * by .*
            modelPatternFinal = modelPatternFinal.Replace("*", @".*");
            return modelPatternFinal;
        }

    }
}
