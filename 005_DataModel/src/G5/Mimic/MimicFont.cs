/*
 * Stores a mimic font as a list of glyphs indexed by codepoint, plus a character-to-codepoint
 * table. GlyphForCodepoint uses the codepoint directly as the list position, so glyphs must be
 * added with AddGlyph in codepoint order. The mapping is replaced as a whole through the
 * write-only UnicodeMapping property.
 */
using System.Collections.Generic;
using System.Linq;

namespace DataModel.G5.Mimic
{
    /// <summary>
    /// Holds the glyphs and the unicode mapping of a mimic font
    /// </summary>
    public class MimicFont
    {
        public string Name { get; set; }
        public int GlyphMaxHeight => 8;
        public int GlyphMaxWidth => 6;

        /// <summary>
        /// Printable ASCII 32–126 and a fixed set of ranges between 192 and 253 count as text; for
        /// example, 65 is true, while 195 and 31 are false.
        /// </summary>
        public bool IsTextCodepoint(int codepoint)
        {
            switch (codepoint)
            {
                case < 32:
                    return false;
                case >= 32 and <= 126:
                    return true;
                case >= 192 and <= 194:
                    return true;
                case 197:
                    return true;
                case >= 200 and <= 202:
                    return true;
                case >= 204 and <= 206:
                    return true;
                case >= 210 and <= 212:
                    return true;
                case >= 217 and <= 221:
                    return true;
                case >= 223 and <= 226:
                    return true;
                case 229:
                    return true;
                case >= 231 and <= 234:
                    return true;
                case >= 236 and <= 238:
                    return true;
                case >= 241 and <= 244:
                    return true;
                case >= 248 and <= 253:
                    return true;
                default:
                    return false;
            }
        }

        public SortedList<long, int> UnicodeMapping
        {
            set => m_unicodeMapping = value;
        }

        public int GetGlyphCount()
        {
            return m_glyphs.Count;
        }

        public Glyph GlyphForCodepoint(int codepoint)
        {
            // Throws when the codepoint is negative or not below the glyph count.
            return m_glyphs[codepoint];
        }

        public void AddGlyph(Glyph glyph)
        {
            m_glyphs.Add(glyph);
        }

        public int CharToCodepoint(char character)
        {
            // The char widens to a long key; an unmapped character throws, so check IsCharMapped
            // first.
            return m_unicodeMapping[character];
        }

        public bool IsCharMapped(char character)
        {
            return m_unicodeMapping.ContainsKey(character);
        }

        public char CodepointToChar(int codepoint)
        {
            // The reverse lookup scans the values. If several characters share a codepoint, the
            // smallest key wins; an unmapped codepoint gives -1, which ElementAt rejects.
            int index = m_unicodeMapping.IndexOfValue(codepoint);
            return (char) m_unicodeMapping.Keys.ElementAt(index);
        }

        protected List<Glyph> m_glyphs = new List<Glyph>();
        protected SortedList<long, int> m_unicodeMapping = new SortedList<long, int>();
    }
}
