/*
 * Keeps, per character position, a list of characters that may replace it, read back by index
 * through GetReplacement. The string constructor gives each position of the input the same
 * candidate set, and the dictionary constructor stores the caller's map itself.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace VelraBex.Common.DataTypes
{
    public class CharSetReplacement
    {
        private readonly Dictionary<int, List<char>> replacements = new Dictionary<int, List<char>>();

        public CharSetReplacement(Dictionary<int, List<char>> valuesToReplace)
        {
            replacements = valuesToReplace;
        }

        public CharSetReplacement(string initialString)
        {
            var sourceCharacters = GetSourceCharacters(initialString);

            for (int i = 0; i < initialString.Length; i++)
            {
                // ToList gives each position its own list. An empty string adds no entries, so
                // GetReplacement then throws for every index.
                replacements.Add(i, sourceCharacters.ToList());
            }
        }

        private IEnumerable<char> GetSourceCharacters(string comparsionItem)
        {
            var numbers = Enumerable.Range(0, 10).Select(i => Convert.ToChar(i + '0'));

            var letters = Enumerable.Range(65, 26).Select(x => (Char)x);

            // A digit anywhere takes priority, so "A1" gets 0-9 only, "AB" gets A-Z only, and "-"
            // gets both sets, digits first.
            if (comparsionItem.Any(c => char.IsDigit(c)))
            {
                return numbers;
            }

            if (comparsionItem.Any(char.IsLetter))
            {
                return letters;
            }

            return numbers.Union(letters);
        }

        public IEnumerable<char> GetReplacement(int index)
        {
            return replacements[index];
        }
    }
}
