using System;
using System.ComponentModel;
using System.Linq;

namespace VelraBex.Common.Extensions
{
    public static class EnumExtensions
    {
        /// <summary>
        /// The text of the value's [Description], or its name when it has none.
        /// </summary>
        public static string GetDescription(this Enum value)
        {
            return value.GetAttributeOfType<DescriptionAttribute>()?.Description ?? value.ToString();
        }

        /// <summary>
        /// The value's attribute of type T, or null.
        /// </summary>
        public static T GetAttributeOfType<T>(this Enum value) where T : Attribute
        {
            var field = value.GetType().GetField(value.ToString());
            return field?.GetCustomAttributes(typeof(T), false).Cast<T>().FirstOrDefault();
        }
    }
}
