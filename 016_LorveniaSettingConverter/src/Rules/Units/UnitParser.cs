/*
 * Turns unit text into Unit objects, using a unit table that is loaded once from a template file.
 * Initialize loads the template under a lock and copies the template's errors into the shared
 * Errors collection. Parse and IsSymbolPredefined read the same template's Units dictionary, so
 * what they find depends on what has been loaded when they are called. Parse tries, in order, a
 * hard-coded case, an exact table lookup, prefix plus table symbol, and finally falls back to a
 * unit built from the raw text.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.Interface.Rules.Units;

namespace Lorvenia.SettingConverter.Rules.Units
{
	/// <summary>
	/// Defines the UnitParser class.
	/// </summary>
	public static class UnitParser
	{
		#region Private fields

		private static readonly object SynchronizationObject = new object();

		private static bool Initialized = false;

		private static UnitTemplate UnitTemplate = new UnitTemplate();

		private static IDictionary<string, UnitInfo> Units => UnitTemplate.Units;

		#endregion
		
		#region Public accessors

		/// <summary>
		/// Gets Errors.
		/// </summary>
		public static readonly IErrorCollection Errors = new ErrorCollection();

		#endregion

		#region Public static methods

		/// <summary>
		/// Load the unit template file.
		/// </summary>
		public static bool Initialize(IConverterSettings settings)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			lock (SynchronizationObject)
			{
				// Initialized takes Load's result, so after a failed load it stays false and the
				// next call tries to load again.
				if (!Initialized)
				{
					Initialized = UnitTemplate.Load(settings.UnitTemplateFilePath,
                        settings.UnitTemplateSchemaFilePath);
					// Clearing first keeps errors from an earlier failed attempt from piling up
					// with those of a retry.
					Errors.ClearErrors();
					Errors.AddErrors(UnitTemplate);
				}

				return Initialized;
			}
		} // Initialize

		/// <summary>
		/// Parses a string to a unit.
		/// </summary>
		public static Unit Parse(string text)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			text = text.Trim();

			// The match is ordinal and case-sensitive, and runs on the trimmed text.
			if (String.Compare(text, "1/h", StringComparison.Ordinal) == 0)
			{
				return new Unit(new BaseUnit(BaseUnit.BaseUnitSymbolHour, BaseUnit.BaseUnitSymbolHour, true, 
					BaseUnit.DefaultPrefix, -1));
			}
			
			// Check if it is a known unit.
			if (Units.TryGetValue(text, out UnitInfo unitInfo))
			{
				Unit u = new Unit(unitInfo.BaseUnits);

				// A plain symbol from the table gets prefix 0 on its first base unit, whatever the
				// table entry holds.
				u.SetPrefix(unitInfo.BaseUnits[0].SymbolHash, 0);
				return u;
			}

			// try with prefix long symbols
			BaseUnitPrefix[] values = (BaseUnitPrefix[]) Enum.GetValues(typeof(BaseUnitPrefix));
			// Prefixes are tried from the smallest absolute enum value upward. The first one whose
			// symbol starts the text and leaves a known unit after it wins.
			foreach (BaseUnitPrefix prefix in values.OrderBy(x => Math.Abs((int) x)))
			{	
				string prefixString = BaseUnit.GetPrefixSymbol(prefix);
				if (text.StartsWith(prefixString))
				{
					string unit = text.Substring(prefixString.Length);
					if (Units.TryGetValue(unit, out unitInfo))
					{
						Unit u = new Unit(unitInfo.BaseUnits);
						// The enum's numeric value becomes the prefix, which GetMultiplier uses as
						// a power of ten.
						u.SetPrefix(unitInfo.BaseUnits[0].SymbolHash, (int) prefix);
						return u;
					}
				}
			}

			// Unknown text is kept as a base unit named by the text itself, with the default
			// prefix and power.
			return new Unit(new BaseUnit(text, text, false, BaseUnit.DefaultPrefix, BaseUnit.DefaultPower));
		} // Parse

		/// <summary>
		/// Determines if the symbol is already defined in the current unit system.
		/// </summary>
		public static bool IsSymbolPredefined(string symbol)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			return Units.ContainsKey(symbol);
		} // IsSymbolPredefined

		#endregion
	} // UnitParser
} // Lorvenia.SettingConverter.Rules.Units
