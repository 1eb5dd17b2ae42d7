/*
 * Flattens a group tree into one dictionary keyed by each parameter's IdSettingFullName. For each
 * group it adds that group's parameters first, then the results of recursing into its subgroups.
 */
using System.Collections.Generic;
using Lorvenia.Data.DeviceModels;

namespace Lorvenia.Data.Extensions
{
	public static class SettingExtension
	{
		public static IDictionary<string, GenericParameter> GetFlatIds(this ICollection<GenericGroup> groups)
		{
			Dictionary<string, GenericParameter> toReturned = new Dictionary<string, GenericParameter>();
			if (groups != null)
			{
				foreach (GenericGroup tg in groups)
				{
					foreach (GenericParameter tp in tg.Parameters)
					{
						// The first parameter seen for a key wins, and later duplicates are
						// skipped, including those found in subgroups. A null collection, at the
						// top or as a group's Groups, gives an empty dictionary.
						if (!toReturned.ContainsKey(tp.IdSettingFullName))
						{
							toReturned.Add(tp.IdSettingFullName, tp);
						}
					}
					foreach (KeyValuePair<string, GenericParameter> idParameter in tg.Groups.GetFlatIds())
					{
						if (!toReturned.ContainsKey(idParameter.Key))
						{
							toReturned.Add(idParameter.Key, idParameter.Value);
						}
					}
				}
			}

			return toReturned;
		}
	}
}
