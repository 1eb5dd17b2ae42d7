/*
 * Naming helpers: a comparer ordering values by string length then CompareTo, an integer pair
 * index, and the last two characters of an enum value's name.
 */
using System;
using System.Collections.Generic;
using System.Collections;

namespace MelbeZo.Utils
{
    class ComComparer : IComparer
    {

        public int Compare(Object x, Object y)
        {
            if (x == null || y == null)
            {
                throw new ArgumentNullException();
            }

            string s1 = x.ToString();
            string s2 = y.ToString();

            // Length decides first, so "9" sorts before "10".
            if (s1.Length < s2.Length)
            {
                return -1;
            }

            if (s1.Length > s2.Length)
            {
                return 1;
            }

            return s1.CompareTo(s2);
        }
    }

    public static class AutoNamingUtils
    {
        public static int CombinationPairsIndex(int lowerNumber, int greaterNumber)
        {
            // Integer division truncates: lower 1, greater 4 gives 6 - 4 + 1 = 3.
            return ((3 * greaterNumber / 2) - 4 + lowerNumber);
        }

        public static string BusbarsTiedToString(Globals.teBusbarsTied busbarsTied)
        {
            string strRes = busbarsTied.ToString();
            return strRes.Substring(strRes.Length - 2);
        }
    }
}
