using System.Reflection;

namespace VelraBex.Common.Common.Extensions
{
    public static class ObjectExtensions
    {
        private const BindingFlags Flags = BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.FlattenHierarchy;

        /// <summary>
        /// The value of the named property (non-public setters included).
        /// </summary>
        public static object GetPropertyValue(this object item, string propertyName)
        {
            return item.GetType().GetProperty(propertyName, Flags).GetValue(item);
        }

        public static void SetPropertyValue(this object item, string propertyName, object value)
        {
            item.GetType().GetProperty(propertyName, Flags).SetValue(item, value);
        }
    }
}
