/*
 * Treats an ExpandoObject as a string-keyed dictionary of rule fields, in which any key that
 * contains "condition", in any letter case, marks a condition entry. AddCondition stores a
 * ConditionModel under the first free key in the series Condition1, Condition2 and so on. The
 * getters collect the ConditionModel values, or their Ids, found under matching keys and skip
 * values of other types.
 */
using System.Collections.Generic;
using System.Dynamic;
using Lorvenia.Data.Models;

namespace Lorvenia.Data.Extensions
{
	public static class ExpandoExtensions
	{
		private const string ConditionPattern = "Condition{0}";

		public static void CopyConditionsFrom(this ExpandoObject that, ExpandoObject from)
		{
			IDictionary<string, object> to = that;
			IDictionary<string, object> source = from;

			foreach (string key in source.Keys)
			{
				// Matching is by substring, so a key such as "ConditionIndex" is copied as well.
				// If the target already has a key, Add throws.
				if (key.IndexOf(ConditionKey, System.StringComparison.InvariantCultureIgnoreCase) >= 0)
				{
					to.Add(key, source[key]);
				}
			}
		}
		public static void AddCondition(this ExpandoObject that, ConditionModel condition)
		{
			bool search = true;
			int conditionIndex = 1;

			// Example: with Condition1 and Condition2 present, the loop tests 1 and 2, then adds
			// under Condition3. Gaps are reused, so if only Condition2 exists, the new entry goes
			// under Condition1.
			while (search)
			{
				string key = string.Format(ConditionPattern, conditionIndex);
				IDictionary<string, object> rule = that;
				if (!rule.ContainsKey(key))
				{
					rule.Add(key, condition);
					search = false;
				}
				conditionIndex++;
			}
		}
		public static IList<ConditionModel> GetConditions(this ExpandoObject that)
		{
			List<ConditionModel> conditions = new List<ConditionModel>();
			foreach (KeyValuePair<string, object> item in that)
			{
				if (item.Key.IndexOf("condition", System.StringComparison.InvariantCultureIgnoreCase) >= 0)
				{
					if (item.Value is ConditionModel condition)
					{
						conditions.Add(condition);
					}
				}
			}

			return conditions;
		}
		public static IList<string> GetConditionById(this ExpandoObject that)
		{
			List<string> conditionsById = new List<string>();
			foreach (KeyValuePair<string, object> item in that)
			{
				if (item.Key.IndexOf("condition", System.StringComparison.InvariantCultureIgnoreCase) >= 0)
				{
					if (item.Value is ConditionModel condition)
					{
						conditionsById.Add(condition.Id);
					}
				}
			}

			return conditionsById;
		}

		private static string ConditionKey = "condition";
	}
}
