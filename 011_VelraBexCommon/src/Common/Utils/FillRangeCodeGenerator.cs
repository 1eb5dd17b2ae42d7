/*
 * Expands a pattern into every string made by replacing each '*' with each character that the
 * CharSetReplacement offers for that position. Position numbers sent to the replacement skip the
 * '-' separators seen so far, but the character is written at the real index. As a result,
 * separators stay in the output and the count of results is the product of the replacement set
 * sizes.
 */
using System.Collections.Generic;
using System.Linq;
using System.Text;
using VelraBex.Common.DataTypes;

namespace VelraBex.Common.Common.Utils
{
    public static class FillRangeCodeGenerator
    {
        public static readonly char[] Separators = {'-'};
        public const char DefaultWildCard = '*';

        public static IEnumerable<string> GetVariations(string initalString, CharSetReplacement charSetReplacement)
        {
            var strings = new List<string> { initalString };
            var removedCharCount = 0;
            for (var i = 0; i < initalString.Length; i++)
            {
                var actualChar = initalString[i];
                if (Separators.Contains(actualChar))
                {
                    // Separators before the wildcard shift its logical position. In "AB-*" the
                    // wildcard at index 3 asks for replacement position 2.
                    removedCharCount++;
                }

                if (actualChar == DefaultWildCard)
                {
                    // Each wildcard multiplies the list. Two wildcards with 10 options each give
                    // 100 strings.
                    var variations = ReplaceElementWithTableElements(strings, i, i - removedCharCount, charSetReplacement);
                    strings.Clear();
                    strings.AddRange(variations);
                }
            }

            return strings;
        }

        private static List<string> ReplaceElementWithTableElements(List<string> initalStrings, int index, int replacementIndex, CharSetReplacement charSetReplacement)
        {
            var output = new List<string>();

            foreach (var str in initalStrings)
            {
                foreach (var character in charSetReplacement.GetReplacement(replacementIndex))
                {
                    var stringBuilder = new StringBuilder(str);
                    // Overwrites the '*' in place, so the length and the separators are kept.
                    stringBuilder[index] = character;
                    output.Add(stringBuilder.ToString());
                }
            }

            return output;
        }
    }
}
