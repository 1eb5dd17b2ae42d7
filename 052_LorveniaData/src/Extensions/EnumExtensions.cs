/*
 * Enum helpers. GetDescription returns the DescriptionAttribute text of an enum value, or null
 * when T is not an enum or the member has no such attribute. IsOneOf tests whether a value equals
 * any item in a list.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.Linq;

namespace Lorvenia.Data.Extensions
{
	public static class EnumExtensions
	{
		public static string GetDescription<T>(this T e) where T : IConvertible
		{
			if (e is Enum)
			{
				Type enumType = e.GetType();
				Array values = Enum.GetValues(enumType);

				// Values are unboxed as Int32, so the enum must have int as its underlying type.
				foreach (Int32 val in values)
				{
					if (val == e.ToInt32(CultureInfo.InvariantCulture))
					{
						DescriptionAttribute d = enumType.GetMember(enumType.GetEnumName(val) ?? throw new InvalidOperationException())[0].GetCustomAttributes(typeof(DescriptionAttribute), false).FirstOrDefault() as DescriptionAttribute;
						if (d != null)
						{
							return d.Description;
						}
					}
				}
			}
			return null;
		}

		public static bool IsOneOf<T>(this T that, params T[] collection) where T : IConvertible
		{
			// A null or empty list gives false. Object.Equals compares boxed values, so equal
			// values of the same type match.
			if (collection == null || !collection.Any())
			{
				return false;
			}

			return collection.Any(x => Object.Equals(x, that));
		}
	}
}
