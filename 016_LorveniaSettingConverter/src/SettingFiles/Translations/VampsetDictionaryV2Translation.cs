/*
 * Holds one translation text plus the set of parameter name and attribute combinations it applies
 * to, stored as "name|code" strings. Patterns loaded from a file use the raw code string, while
 * lookups map the attribute type to a one-letter code. The two therefore only match when the file
 * uses those same letters.
 */
using Lorvenia.SettingConverter.Interface.SettingFiles.Translations;
using System.Collections.Generic;

namespace Lorvenia.SettingConverter.SettingFiles.Translations
{
    public class VampsetDictionaryV2Translation
    {
        private const string Separator = "|";

        private readonly HashSet<string> patterns = new HashSet<string>();

        public string Translation { get; }

        public VampsetDictionaryV2Translation(string translation)
        {
            this.Translation = translation;
        }

        public void AddPattern(string name, string attribute)
        {
            string pattern = CreatePattern(name, attribute);
            this.patterns.Add(pattern);
        }

        public bool Contains(string name, ParameterAttributeType attribute)
        {
            string pattern = CreatePattern(name, attribute);
            return this.patterns.Contains(pattern);
        }

        public bool IsEmpty()
        {
            // A translation without patterns serves as the fallback for any parameter.
            return this.patterns.Count == 0;
        }

        private string CreatePattern(string name, string attribute)
        {
            // For example, name "Mode" with attribute Label gives "Mode|L".
            return name + Separator + attribute;
        }

        private string CreatePattern(string name, ParameterAttributeType attribute)
        {
            string attributePattern = GetParameterAttributePattern(attribute);
            return CreatePattern(name, attributePattern);
        }

        private string GetParameterAttributePattern(ParameterAttributeType attribute)
        {
            switch (attribute)
            {
                case ParameterAttributeType.Label: return "L";
                case ParameterAttributeType.Description: return "D";
                case ParameterAttributeType.Enumeration: return "E";
                case ParameterAttributeType.Value: return "V";
                // None and unlisted types give an empty code, so the pattern becomes for example
                // "Mode|".
                default: return string.Empty;
            }
        }
    }
}
