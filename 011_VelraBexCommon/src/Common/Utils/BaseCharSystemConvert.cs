/*
 * Converts between longs and strings in a positional number system whose digits are the characters
 * of the given alphabet, so the base is the alphabet's length (36 by default). LongToBase writes
 * digits from the right, and BaseToLong sums each digit times the base raised to its position.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace VelraBex.Common.Common.Utils
{
    public class BaseCharSystemConvert
    {
        private readonly char[] baseChars;
        private readonly Dictionary<char, int> charValues;

        public BaseCharSystemConvert(string characterBase = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ")
        {
            this.baseChars = characterBase.ToCharArray();
            // Maps each character to its digit value. A character repeated in the alphabet makes
            // ToDictionary throw.
            this.charValues = this.baseChars.Select((c, i) => new { Char = c, Index = i }).ToDictionary(c => c.Char, c => c.Index);
        }
        
        /// <summary>
        /// e.g. LongToBase(15) returns F with the default character base
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public string LongToBase(long value)
        {
            long targetBase = baseChars.Length;
            // Determine exact number of characters to use.
            var digits = 1;
            // Counts the digits first so the buffer is exact. With base 36, 100 / 36 = 2 adds a
            // digit and 2 / 36 = 0 stops, giving 2 digits.
            for (var rest = value / targetBase; rest > 0; rest /= targetBase)
            {
                digits++;
            }
            char[] buffer = new char[digits];
            var i = buffer.Length;
            do
            {
                // 100 % 36 = 28 gives 'S', then 100 / 36 = 2 gives '2', so the result is "2S".
                // Zero still yields "0" because the loop runs once.
                buffer[--i] = baseChars[value % targetBase];
                value /= targetBase;
            }
            while (value > 0);

            return new string(buffer, i, buffer.Length - i);
        }

        /// <summary>
        /// e.g. BaseToLong("F") returns 15 with the default character base
        /// </summary>
        /// <param name="number">A singel- or multi-character string.</param>
        /// <returns></returns>
        public long BaseToLong(string number)
        {
            // Returns -1 if any character is outside the alphabet. An empty string passes this
            // check and yields 0.
            if (!number.All(num => baseChars.Contains(num)))
            {
                return -1;
            }

            char[] cArr = number.ToCharArray();
            var index = cArr.Length - 1;
            var baseLen = baseChars.Length;
            int current;
            long l = 0;
            for (var i = 0; i < cArr.Length; i++)
            {
                current = charValues[cArr[i]];
                // Most significant digit first: "2S" gives 2·36¹ + 28·36⁰ = 100.
                l += current * (long)Math.Pow(baseLen, index--);
            }

            return l;
        }
    }
}
