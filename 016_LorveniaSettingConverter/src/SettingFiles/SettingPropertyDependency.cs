/*
 * Chooses one of several vector properties based on the primary vector property's value at a given
 * index. Entries are registered per primary value, and the first registration for a value wins.
 */
using System.Collections.Generic;

namespace Lorvenia.SettingConverter.SettingFiles
{
    public class SettingPropertyDependency
    {
        public SettingVectorProperty PrimarySettingProperty { get; }

        private readonly Dictionary<string, SettingVectorProperty> dependentSettingProperties = new Dictionary<string, SettingVectorProperty>();

        public SettingPropertyDependency(SettingVectorProperty primarySettingProperty)
        {
            PrimarySettingProperty = primarySettingProperty;
        }

        public void AddProperty(string value, SettingVectorProperty dependentSettingProperty)
        {
            if (!dependentSettingProperties.ContainsKey(value))
            {
                dependentSettingProperties.Add(value, dependentSettingProperty);
            }
        }

        /// <summary>
        /// For example, with primary values ["A", "B"] and an entry only for "A", index 0 gives A's
        /// property and index 1 gives null.
        /// </summary>
        public SettingVectorProperty GetProperty(int valueIndex)
        {
            var value = PrimarySettingProperty.GetValue(valueIndex);
            if (!dependentSettingProperties.ContainsKey(value))
            {
                return null;
            }

            return dependentSettingProperties[value];
        }
    }
}
