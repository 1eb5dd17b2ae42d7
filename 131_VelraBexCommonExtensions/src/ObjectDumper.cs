using System.Collections;
using System.Linq;
using System.Reflection;

namespace VelraBex.Common.Extensions
{
    /// <summary>
    /// One-line text of an object for the log: simple values as they are, collections item by
    /// item, other objects as their public properties.
    /// </summary>
    public static class ObjectDumper
    {
        public static string Dump(object value)
        {
            switch (value)
            {
                case null:
                    return "null";
                case string text:
                    return text;
                case IEnumerable items:
                    return "{" + string.Join(", ", items.Cast<object>().Select(Dump)) + "}";
            }

            var type = value.GetType();
            if (type.IsPrimitive || type.IsEnum || value is System.DateTime || value is decimal)
            {
                return value.ToString();
            }

            return "{" + string.Join(", ", type.GetProperties(BindingFlags.Public | BindingFlags.Instance)
                .Where(p => p.GetIndexParameters().Length == 0)
                .Select(p => p.Name + "=" + SafeGet(p, value))) + "}";
        }

        private static string SafeGet(PropertyInfo property, object value)
        {
            try
            {
                var propertyValue = property.GetValue(value);
                return propertyValue is IEnumerable && !(propertyValue is string) ? propertyValue.GetType().Name : propertyValue?.ToString() ?? "null";
            }
            catch (TargetInvocationException)
            {
                return "?";
            }
        }
    }
}
