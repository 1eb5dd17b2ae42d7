using System.Collections.Generic;

namespace Lorvenia.SettingConverter.Tools
{
    /// <summary>
    /// Strings are equal when they are equal once trailing white space is cut off.
    /// </summary>
    public class StringTrimEndEqualityComparer : IEqualityComparer<string>
    {
        public bool Equals(string x, string y)
        {
            return string.Equals(x?.TrimEnd(), y?.TrimEnd());
        }

        public int GetHashCode(string obj)
        {
            return obj?.TrimEnd().GetHashCode() ?? 0;
        }
    }
}
