using System;
using System.Collections.Generic;
using System.Linq;

namespace DataModel.SmartSetup
{
    /// <summary>
    /// Checks a value against a rule of a smart-setup library: an empty rule allows everything;
    /// otherwise the rule lists allowed values separated by ',' or ';', and an entry ending in '*'
    /// allows every value that starts with the text before it. Case is ignored.
    /// </summary>
    public static class ElementValidator
    {
        public static bool IsValid(string rule, params string[] values) => IsValid(rule, (IEnumerable<string>)values);

        public static bool IsValid(string rule, IEnumerable<string> values)
        {
            if (string.IsNullOrWhiteSpace(rule))
            {
                return true;
            }

            var entries = rule.Split(new[] { ',', ';' }, StringSplitOptions.RemoveEmptyEntries).Select(e => e.Trim()).ToList();
            return (values ?? Enumerable.Empty<string>()).Where(v => v != null).Any(value => entries.Any(entry => Matches(entry, value.Trim())));
        }

        private static bool Matches(string entry, string value)
        {
            if (entry == "*")
            {
                return true;
            }

            return entry.EndsWith("*")
                ? value.StartsWith(entry.Substring(0, entry.Length - 1), StringComparison.OrdinalIgnoreCase)
                : string.Equals(entry, value, StringComparison.OrdinalIgnoreCase);
        }
    }
}
