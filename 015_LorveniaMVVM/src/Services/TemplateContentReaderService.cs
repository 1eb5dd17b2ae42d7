/*
 * Reads a template file, takes out the approval key embedded in it and returns the remaining text
 * flattened into one string. The key is left in the Key property for callers to read after
 * ReadContent. Each call resets Key, so it reflects only the last file read.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Lorvenia.Data.Extensions;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.SettingConverter.Consts;

namespace Lorvenia.MVVM.Services
{
    public class TemplateContentReaderService : IContentReaderService
    {
        public string Key { get; set; }

        public string ReadContent(string filePath)
        {
            List<string> lines = File.ReadAllLines(filePath).ToList();
            return ReadAndSkipKey(lines);
        }

        /// <summary>
        /// Only the first line holding a non-empty se-approval element, opened and closed on that
        /// same line, supplies the key; later matches stay in the content. For a line containing
        /// &lt;se-approval&gt;K&lt;/se-approval&gt;, Key becomes K, and that line is put back at
        /// its index with the element built from ConfigurationSEApproval's name around the key
        /// removed.
        /// </summary>
        private string ReadAndSkipKey(List<string> lines)
        {
            Key = string.Empty;
            string keyLine = string.Empty;
            int index = -1;
            for (int i = 0; i < lines.Count; i++)
            {
                string currLine = lines[i];
                Match match = Regex.Match(currLine, "(?<=\\<se-approval>).+?(?=\\</se-approval>)");
                if (match.Success)
                {
                    Key = match.Value;
                    keyLine = currLine.Replace(ConversionTemplateNames.ConfigurationSEApproval.LocalName.ToXmlOpenBrackets() + Key + ConversionTemplateNames.ConfigurationSEApproval.LocalName.ToXmlCloseBrackets(), string.Empty);
                    index = i;

                    break;
                }
            }

            if (index > -1)
            {
                lines.RemoveAt(index);
                lines.Insert(index, keyLine);
            }

            // Lines are trimmed, blank ones are dropped and the rest are joined with no separator,
            // so line breaks and indentation do not affect the result. A key line left blank
            // disappears entirely.
            return string.Join(string.Empty, lines.Select(x => x.Trim()).Where(x => !string.IsNullOrWhiteSpace(x)));
        }
    }
}
