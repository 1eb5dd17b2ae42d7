using System;
using System.Collections.Generic;
using System.IO;
using Melrovex.Globalization;

namespace Studio.Data.Facade.FilesManagement
{
    /// <summary>
    /// Contain extensions utilities methods.
    /// </summary>
    public static class FileTypeUtils
    {
        #region Static field

        public static char[] AllInvalidChars = new List<char>(Path.GetInvalidFileNameChars()).ToArray();

        /// <summary>
        ///  Invalid Characters in Extensions.
        /// </summary>
        public static Char[] InvalidChars = GeInvalidChars();

        #endregion

        #region Private methods
        /// <summary>
        ///  Get Invalid Characters List.
        /// </summary>
        private static char[] GeInvalidChars()
        {
            // analyse the invlalid characters.
            var charsInExtension = new List<char>(Path.GetInvalidFileNameChars());

            // The control characters 8, 3 and 22 are dropped from the invalid set, so a plain
            // extension holding one of them still passes IsValidPlainExtension.
            charsInExtension.Remove((char)8);
            charsInExtension.Remove((char)3);
            charsInExtension.Remove((char)22);

            return charsInExtension.ToArray();
        }

        #endregion
        
        /// <summary>
        /// To get the reason of Invalid Extension.
        /// </summary>
        /// <param name="extension"> extension </param>
        /// <returns>ErrorMessage</returns>
        public static string GetExtensionErrorMessage(string extension)
        {
            // All leading dots are stripped, so "..<abc>" is judged as "<abc>". An empty or
            // all-dot input leaves an empty string, which passes as a plain extension.
            string s = extension;
            while (s.StartsWith("."))
            {
                s = s.Substring(1);
            }

            // Only the whole-string form "<...>" is a pattern. A lone "<" or ">" at either end
            // gives the bracket message, not the invalid-character message.
            if (s.StartsWith("<"))
            {
                if (s.EndsWith(">"))
                {
                    if (!IsValidMiCOMS1Regex(s))
                    {
                        return LanguageResources.GetString("RegularExpressionFieldIsInvalid");
                    }
                }
                else // Start with < and not end with >
                {
                    return LanguageResources.GetString("ExtensionInExtensionShouldStartWithAndEndWith");
                }
            }
            else if (s.EndsWith(">")) // not start with < but end with > 
            {
                return LanguageResources.GetString("ExtensionInExtensionShouldStartWithAndEndWith");
            }
            else //not start or end with < >
            {
                if (!IsValidPlainExtension(s))
                {
                    return LanguageResources.GetString("ExtensionInExtensionMustNotContainFollowingCharacters");
                }
            }
            // An empty result means the extension is acceptable. This mirrors IsValidExtension
            // branch for branch.
            return string.Empty;
        }
        /// <summary>
        /// To judge whether the fileType's extension is a legal extension.
        /// </summary>
        /// <param name="extension">extension</param>
        /// <returns>bool</returns>
        public static bool IsValidExtension(string extension)
        {
            // This must give the same verdict as GetExtensionErrorMessage: false here exactly when
            // that method returns a non-empty message.
            string s = extension;
            while (s.StartsWith("."))
            {
                s = s.Substring(1);
            }

            if (s.StartsWith("<")) 
            {
                if(s.EndsWith(">"))
                {
                    if (IsValidMiCOMS1Regex(s))
                    {
                        return true;
                    }

                    return false;
                }

                return false;   // Start with < and not end with >
            }

            // This is reached only when the text does not start with "<". A trailing ">" without a
            // leading "<" is rejected.
            if (!s.EndsWith(">")) //not start or end with < >
            {
                if (IsValidPlainExtension(s))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// To judge whether the fileType's extension start with &lt; and end with &gt; is a FennoZa S1 Studio style Regular Expressions.
        /// </summary>
        /// <param name="extension">extension</param>
        /// <returns>bool</returns>
        public static bool IsValidMiCOMS1Regex(string extension)
        {

            try
            {
                // Only the first "<" and then the first ">" are removed, and they need not be at
                // the ends. For example "<a>b" becomes "ab", which is then compiled as a pattern.
                int iBegin = extension.IndexOf("<", StringComparison.Ordinal);
                if(iBegin < 0 )
                {
                    return false;
                }
                
                extension = extension.Remove(iBegin, 1);

                int iEnd = extension.IndexOf(">", StringComparison.Ordinal);
                if(iEnd < 0 )
                {
                    return false;
                }
                
                extension = extension.Remove(iEnd, 1);
                // Matching against an empty input only forces the pattern to compile. An invalid
                // pattern throws ArgumentException, which is reported as false.
                System.Text.RegularExpressions.Regex.Match("", extension);
            }
            catch (ArgumentException)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// To judge whether the fileType's extension is a Plain Extension.
        /// </summary>
        /// <param name="extension">extension</param>
        /// <returns>bool</returns>
        public static bool IsValidPlainExtension(string extension)
        {
            // Any trailing ">" is rejected here, even though callers may already have checked for
            // it.
            if (!extension.EndsWith(">"))
            {
                // This is a linear scan of each forbidden character against each character of the
                // text, so the cost is the extension length times the size of the forbidden set.
                for (int j = 0; j < InvalidChars.Length; j++)
                {
                    string s = extension;
                    for (int i = 0; i < s.Length; i++)
                    {
                        if (s[i] == InvalidChars[j])
                        {
                            return false;
                        }
                    }
                }

                return true;
            }

            return false;
        }
    }
}
