using System;

namespace P30DModEditor.Utils
{
    /// <summary>
    /// one joined line of a print file, sorted by its text
    /// </summary>
    public class SortLine : IComparable<SortLine>
    {
        private readonly string m_strLine;

        public SortLine(string _strLine)
        {
            m_strLine = _strLine ?? "";
        }

        public int CompareTo(SortLine other)
        {
            return string.CompareOrdinal(m_strLine, other.m_strLine);
        }

        public override string ToString()
        {
            return m_strLine;
        }
    }
}
