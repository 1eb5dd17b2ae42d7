using System.Collections.Generic;
using System.Text;

namespace Lorvenia.SettingConverter.Tools
{
    /// <summary>
    /// Reads the items of an enumeration text such as <c>ENUM Off On "Phase A"</c>: items are
    /// separated by white space, and an item holding spaces is written in double quotes.
    /// </summary>
    public class StringEnumParser
    {
        public List<string> Parse(string text, int startIndex)
        {
            List<string> items = new List<string>();
            StringBuilder item = null;
            bool quoted = false;

            for (int i = startIndex; i < text.Length; i++)
            {
                char c = text[i];
                if (quoted)
                {
                    if (c == '"')
                    {
                        quoted = false;
                    }
                    else
                    {
                        item.Append(c);
                    }
                }
                else if (char.IsWhiteSpace(c))
                {
                    if (item != null)
                    {
                        items.Add(item.ToString());
                        item = null;
                    }
                }
                else
                {
                    item = item ?? new StringBuilder();
                    if (c == '"')
                    {
                        quoted = true;
                    }
                    else
                    {
                        item.Append(c);
                    }
                }
            }

            if (item != null)
            {
                items.Add(item.ToString());
            }

            return items;
        }
    }
}
