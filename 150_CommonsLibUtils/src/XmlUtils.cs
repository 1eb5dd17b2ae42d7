using System.IO;
using System.Text;

namespace CommonsLib
{
    public static class XmlUtils
    {
        /// <summary>
        /// Rewrites an XML file with every apostrophe and quote inside attribute values and element text written
        /// as the entities &amp;apos; and &amp;quot;. Markup, comments, CDATA and processing instructions are
        /// copied as they are. Input and output may be the same file.
        /// </summary>
        public static void EscapeApostropheAndQuoteInFile(string inputFile, string outputFile)
        {
            Encoding encoding;
            string text;
            using (StreamReader reader = new StreamReader(inputFile, true))
            {
                text = reader.ReadToEnd();
                encoding = reader.CurrentEncoding;
            }

            StringBuilder result = new StringBuilder(text.Length);
            int i = 0;
            while (i < text.Length)
            {
                if (text[i] != '<')
                {
                    result.Append(EscapeText(text[i]));
                    i++;
                    continue;
                }
                string closing = At(text, i, "<!--") ? "-->" : At(text, i, "<![CDATA[") ? "]]>" : At(text, i, "<?") ? "?>" : At(text, i, "<!") ? ">" : null;
                if (closing != null)
                {
                    int end = text.IndexOf(closing, i);
                    end = end < 0 ? text.Length : end + closing.Length;
                    result.Append(text, i, end - i);
                    i = end;
                    continue;
                }
                // A tag: attribute values are copied with the apostrophes and quotes they hold escaped.
                char quote = '\0';
                while (i < text.Length)
                {
                    char c = text[i++];
                    if (quote == '\0')
                    {
                        result.Append(c);
                        if (c == '"' || c == '\'') quote = c;
                        else if (c == '>') break;
                    }
                    else if (c == quote)
                    {
                        result.Append(c);
                        quote = '\0';
                    }
                    else
                    {
                        result.Append(EscapeText(c));
                    }
                }
            }

            File.WriteAllText(outputFile, result.ToString(), encoding);
        }

        private static bool At(string text, int index, string value)
        {
            return string.CompareOrdinal(text, index, value, 0, value.Length) == 0;
        }

        private static string EscapeText(char c)
        {
            return c == '\'' ? "&apos;" : c == '"' ? "&quot;" : c.ToString();
        }
    }
}
