using System;
using System.Reflection;

namespace Melrovex.Globalization
{
    /// <summary>
    /// Names the method of the target object (a PropertyAttributesProvider) that customizes
    /// the attributes of the marked property at browse-time.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public sealed class PropertyAttributesProviderAttribute : Attribute
    {
        private string mPropertyAttributesProviderName;

        public PropertyAttributesProviderAttribute(string propertyAttributesProviderName)
        {
            mPropertyAttributesProviderName = propertyAttributesProviderName;
        }

        /// <summary>
        /// The provider method of the target, or null when the target has no such method.
        /// </summary>
        public MethodInfo GetPropertyAttributesProvider(object target)
        {
            return target.GetType().GetMethod(mPropertyAttributesProviderName, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);
        }
    }
}
