/*
 * Decides whether parameter values differ between two sources, and formats numbers as text. Values
 * are trimmed and blank entries dropped before comparing, and strings compare exactly, or as
 * invariant-culture doubles when isNumber is set and both sides parse. The five mimic diagram
 * parameter names get an order-insensitive comparison of three-value groups, and the
 * CheckChangesIgnoreCase overloads ignore letter case.
 */
using System;
using System.Globalization;
using System.Linq;
using VelraBex.Infrastructure.Consts;

namespace VelraBex.Common.Common.Utils
{
    public static class ParameterValuesHelper
    {
        public static bool CheckChanges(string parameterName, string[] firstValues, string[] secondValues, bool isNumber = false, int[] indexesToCompare = null)
        {
            var oposite = true;
            // Trimming removes null and blank entries, so a different count of non-blank entries
            // already means changed, and indexesToCompare refers to positions after that removal.
            var values1 = PrepareToCompare(firstValues);
            var values2 = PrepareToCompare(secondValues);
            var result = values1.Length != values2.Length;
            if (!result)
            {
                // Mimic diagram parameters are compared on the raw, untrimmed arrays under their
                // own grouping rule.
                if (IsMimicDiagramParameterName(parameterName))
                {
                    return CheckChangesInMimicDiagram(firstValues, secondValues);
                }
                else
                {
                    for (int i = 0; i < values1.Length; ++i)
                    {
                        // A null indexesToCompare compares every position; the first difference
                        // returns true at once.
                        if (indexesToCompare == null || indexesToCompare.Contains(i))
                        {
                            if (NotEqual(values1[i], values2[i], isNumber))
                            {
                                return oposite;
                            }
                        }
                    }
                }
            }

            return result;
        }

        public static bool CheckIfValueIsSet(string[] array, int[] indicesToCheck = null)
        {
            if (array == null || array.Length == 0)
            {
                return false;
            }

            // The string "0" is the only unset value: ["0","0"] gives false and ["0","5"] gives
            // true.
            string inactiveValue = "0";
            if (indicesToCheck != null)
            {
                return GetValuesOnIndices(array, indicesToCheck).Any(v => v != inactiveValue);
            }

            return array.Any(v => v != inactiveValue);
        }

        private static string[] GetValuesOnIndices(string[] valueArray, int[] indices)
        {
            if (indices == null)
            {
                return valueArray;
            }
            var result = new string[indices.Length];
            for (int i = 0; i < indices.Length; i++)
            {
                // An index at or past the end leaves that slot null.
                if (indices[i] < valueArray.Length)
                {
                    result[i] = valueArray[indices[i]];
                }
            }

            return result;
        }

        public static bool CheckChangesInMimicDiagram(string[] firstValues, string[] secondValues)
        {
            // "255" acts as a terminator, so its first occurrence and everything after it are
            // dropped.
            if (firstValues.Contains("255"))
            {
                firstValues = firstValues.Take(Array.IndexOf(firstValues, "255")).ToArray();
            }

            if (secondValues.Contains("255"))
            {
                secondValues = secondValues.Take(Array.IndexOf(secondValues, "255")).ToArray();
            }

            // n1 is the shorter length; the longer array's surplus counts as a change only if it
            // holds something other than "0" or "255".
            int n1 = firstValues.Length < secondValues.Length ? firstValues.Length : secondValues.Length;
            if (firstValues.Length != secondValues.Length)
            {
                if (firstValues.Skip(n1).Any(x => x != "0" && x != "255") ||
                    secondValues.Skip(n1).Any(x => x != "0" && x != "255"))
                {
                    return true;
                }
            }

            var firstList = new System.Collections.Generic.List<string>(firstValues.Length / 3);
            var secondList = new System.Collections.Generic.List<string>(secondValues.Length / 3);
            // Values are cut into consecutive triples up to n1, ignoring a trailing partial
            // triple, and each side's triples are sorted and joined. So 1,2,3,4,5,6 equals
            // 4,5,6,1,2,3 but not 2,1,3,4,5,6.
            for (int i = 0; i + 2 < n1; i += 3)
            {
                firstList.Add(string.Join(",", firstValues.Skip(i).Take(3)));
                secondList.Add(string.Join(",", secondValues.Skip(i).Take(3)));
            }

            return string.Join("|", firstList.OrderBy(x => x)) != string.Join("|", secondList.OrderBy(x => x));
        }

        public static bool CheckChanges(string firstValue, string secondValue, bool isNumber = false)
        {
            string value1 = PrepareToCompare(firstValue) ?? string.Empty;
            string value2 = PrepareToCompare(secondValue) ?? string.Empty;
            // Null or blank values become empty. For text a length difference alone means changed;
            // for numbers lengths are ignored, so "1.0" and "1" can compare equal.
            bool result = !isNumber && !(value1.Length == value2.Length);
            // && binds tighter than ||, so this is result || NotEqual(value1, value2, isNumber).
            return !result && NotEqual(value1, value2, isNumber) || result;
        }

        private static bool Equal(string val1, string val2, bool isNumber)
        {
            if (isNumber)
            {
                // NumberStyles.Any with the invariant culture accepts signs, exponents and comma
                // thousands separators, so "1,000" equals "1000"; if either side fails to parse,
                // the strings are compared exactly.
                if (double.TryParse(val1, NumberStyles.Any, CultureInfo.InvariantCulture, out double dVal1) &&
                    double.TryParse(val2, NumberStyles.Any, CultureInfo.InvariantCulture, out double dVal2))
                {
                    return dVal1.Equals(dVal2);
                }
            }

            return val1 == val2;
        }

        private static bool NotEqual(string val1, string val2, bool isNumber)
        {
            return !Equal(val1, val2, isNumber);
        }

        private static string[] PrepareToCompare(string[] values)
        {
            return values.Select(v => PrepareToCompare(v)).Where(v => v != null).ToArray();
        }

        private static string PrepareToCompare(this string value)
        {
            // Whitespace-only and null both become null, so callers can drop them or replace them
            // with empty.
            return !string.IsNullOrWhiteSpace(value) ? value.Trim() : null;
        }

        public static string FormatHex(long value, int length)
        {
            // Uppercase hex padded with zeros up to length but never cut: (255, 4) gives "00FF"
            // and (0x12345, 2) gives "12345".
            return value.ToString("X").PadLeft(length, '0');
        }

        public static string FormatDecimal(decimal value, int precision)
        {
            decimal multiplier = (decimal)Math.Pow(10, precision);
            // Truncates rather than rounds: 1.239 with precision 2 becomes 123.9, then 123, then
            // 1.23, printed "1.23"; negatives truncate toward zero. A precision above 28 overflows
            // the conversion of the power of ten to decimal and throws.
            return (Math.Truncate(multiplier * value) / multiplier).ToString($"F{precision}", CultureInfo.InvariantCulture);
        }

        public static bool IsLogicOutput(this string parameterName)
        {
            return parameterName.StartsWith("OMC_LMatrix") || parameterName.StartsWith("OMC_Log")
                || parameterName.StartsWith("OMCB_LMatrix") || parameterName.StartsWith("OMCB_Log");
        }

        private static bool IsMimicDiagramParameterName(string parameterName)
        {
            for (int i = 1; i <= 5; ++i)
            {
                if (parameterName == DBNames.Diagram(i))
                {
                    return true;
                }
            }

            return false;
        }
        public static bool CheckChangesIgnoreCase(string parameterModelPrimaryLeftValue, string parameterModelPrimaryRightValue)
        {
            var value1 = PrepareToCompare(parameterModelPrimaryLeftValue) ?? string.Empty;
            var value2 = PrepareToCompare(parameterModelPrimaryRightValue) ?? string.Empty;
            // After trimming, with blanks as empty, different lengths mean changed; otherwise an
            // invariant-culture case-insensitive compare decides, so " Abc" and "aBC" count as
            // unchanged.
            bool result = !(value1.Length == value2.Length);
            return !result && !string.Equals(value1, value2, StringComparison.InvariantCultureIgnoreCase) || result;
        }

        /// <summary>
        /// Arrays of different lengths count as changed, and blanks are not removed before
        /// comparing.
        /// </summary>
        public static bool CheckChangesIgnoreCase(string[] parameterModelPrimaryLeftValue, string[] parameterModelPrimaryRightValue)
        {
            bool result = parameterModelPrimaryLeftValue.Length != parameterModelPrimaryRightValue.Length;
            if (parameterModelPrimaryLeftValue.Length == parameterModelPrimaryRightValue.Length)
            {
                for (int i = 0; i < parameterModelPrimaryLeftValue.Length; i++)
                {
                    // Each element goes through the single-string overload, so it is trimmed and
                    // compared without case; the loop ORs every result and does not stop early.
                    result |= CheckChangesIgnoreCase(parameterModelPrimaryLeftValue[i],
                        parameterModelPrimaryRightValue[i]);
                }
            }

            return result;
        }
    }
}
