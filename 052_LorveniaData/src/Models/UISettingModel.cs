/*
 * A setting model whose Details start as one default rule. That rule is an ExpandoObject with an
 * empty formula, report message and notes, and a Strict conversion type stored as text.
 * AddCondition adds a condition to every rule under the same next key, and RemoveCondition drops a
 * key from every rule.
 */
using System.Collections.Generic;
using System.Dynamic;
using Lorvenia.Data.Enums;
using Lorvenia.Data.Extensions;

namespace Lorvenia.Data.Models
{
	public sealed class UISettingModel : SettingModel<object>
	{
		public UISettingModel()
		{
			Details = DefaultDetails;
		}

		//conditions keys
		private int _currentConditionIndex = 1;
		private string _conditionPattern = "Condition{0}";

		/// <summary>
		/// Each read builds a new collection with a new rule, so callers never share a default
		/// instance.
		/// </summary>
		public static System.Collections.ObjectModel.ObservableCollection<object> DefaultDetails => new System.Collections.ObjectModel.ObservableCollection<object> { DefaultRule };

		public override void AddCondition(ConditionModel conditionModel)
		{
			foreach (object o in Details)
			{
				IDictionary<string, object> rule = (IDictionary<string, object>)o;
				// The index is shared by all rules and only grows, so after Condition1 is removed
				// the next add still uses Condition2. Each item must be dictionary-like or the
				// cast throws, and an existing key makes Add throw.
				string key = string.Format(_conditionPattern, _currentConditionIndex);
				rule.Add(key, conditionModel);
			}
			_currentConditionIndex++;
		}
		public void RemoveCondition(string key)
		{
			foreach (object o in Details)
			{
				IDictionary<string, object> rule = (IDictionary<string, object>)o;
				rule.Remove(key);
			}
		}

		public static ExpandoObject DefaultRule
		{
			get
			{
				dynamic e = new ExpandoObject();
				e.ValueFormula = string.Empty;
				e.ConversionType = ConversionType.Strict.ToString();
				e.ReportMessage = string.Empty;
				e.Notes = string.Empty;
				return e;
			}
		}
	}
}
