using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Units;

namespace Lorvenia.SettingConverter.Rules.Units
{
	/// <summary>
	/// Defines the Unit class.
	/// </summary>
	public class Unit: IUnit, IComparable
	{
		#region Private consts

		/// <summary>
		/// Joins the non-"one" base units in ToString, so a product of metres and seconds prints
		/// with this sign between them.
		/// </summary>
		private const string BaseUnitSeparator = "*";

		#endregion

		#region Private fields

		/// <summary>
		/// Always seeded with the dimensionless "one" entry, which collects prefixes left over when
		/// other base units cancel out; IsEmpty and Multiply rely on that key being present.
		/// Sorting by symbol keeps both hash strings independent of the order the units were
		/// multiplied in.
		/// </summary>
		private readonly SortedDictionary<string, BaseUnit> baseUnits = 
			new SortedDictionary<string, BaseUnit>
			{
				{BaseUnit.BaseUnitSymbolOne, new BaseUnit(BaseUnit.BaseUnitSymbolOne, BaseUnit.BaseUnitSymbolOne, true,
					BaseUnit.DefaultPrefix, BaseUnit.DefaultPower)}
			};

		#endregion		
		
		#region Public accessors

		/// <summary>
		/// Gets the base units.
		/// </summary>
		public IEnumerable<BaseUnit> BaseUnits => baseUnits.Values;

		/// <summary>
		/// Gets the prefix of the unit
		/// </summary>
		public int Prefix => BaseUnits.Sum(x => x.Prefix);

		#endregion

		#region Constructors
		// -------------------------------------------------------------------------------------------
		// Constructors
		// -------------------------------------------------------------------------------------------

		/// <summary>
		/// Initializes a new instance of the <see cref="Unit"/> class.
		/// </summary>
		public Unit()
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------
		} // Unit

		/// <summary>
		/// Initializes a new instance of the <see cref="Unit"/> class.
		/// </summary>
		public Unit(BaseUnit baseUnit) : this()
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			Multiply(baseUnit);
		} // Unit

		/// <summary>
		/// Initializes a new instance of the <see cref="Unit"/> class.
		/// </summary>
		public Unit(IEnumerable<BaseUnit> baseUnits) : this()
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			foreach (BaseUnit baseUnit in baseUnits)
			{
				// Multiplying in each base unit merges repeated symbols: two entries for the same
				// symbol give one entry with summed power and prefix.
				Multiply(baseUnit);
			}	
		} // Unit

		#endregion

		#region Public methods

		/// <summary>
		/// Determines whether this instance is dimensionless.
		/// </summary>
		public bool IsEmpty()
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			return baseUnits.Count == 1 && baseUnits[BaseUnit.BaseUnitSymbolOne].Prefix == 0 &&
			       baseUnits[BaseUnit.BaseUnitSymbolOne].Power == 1;
		} // IsEmpty

		/// <summary>
		/// Creates a new instance of <see cref="IUnit"/> with the same properties as the current instance.
		/// </summary>
		public IUnit Clone()
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			return new Unit(BaseUnits);
		} // Clone

		/// <summary>
		/// Returns an inverse instance of this instance.
		/// </summary>
		public IUnit Inverse()
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			List<BaseUnit> newBaseUnits = new List<BaseUnit>();

			// Every entry is inverted, including the "one" entry, so its collected prefix changes
			// sign along with the rest.
			foreach (BaseUnit baseUnit in BaseUnits)
			{
				BaseUnit newBaseUnit = baseUnit.Inverse();

				newBaseUnits.Add(newBaseUnit);
			}

			// Rebuilding through the constructor merges the inverted entries into a fresh "one"
			// entry instead of replacing it.
			return new Unit(newBaseUnits);
		} // Inverse

		/// <summary>
		/// Returns the value multiplier of this instance toward the parameter instance.
		/// </summary>
		public double GetMultiplier(IUnit unit)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			return Math.Pow(10, Prefix - unit.Prefix);
		} // GetMultiplier

		/// <summary>
		/// Determines if this unit is comperable with other unit.
		/// </summary>
		public bool IsCompatible(IUnit other)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			if (other is Unit otherUnit)
			{
				// units must match exactly unless one of them is empty.
				if (IsEmpty() ^ other.IsEmpty())
				{
					// An empty unit fits with any other unit, so scaling by a plain number never
					// fails. Two empty units fall through to the hash comparison, which also
					// matches.
					return true;
				}

				// compare hash strings of both units.
				string otherHash = otherUnit.GetCompatibilityHash();

				// The compatibility hash leaves out prefixes, so kilometre and metre are
				// compatible while metre and second are not.
				return string.CompareOrdinal(GetCompatibilityHash(), otherHash) == 0;
			}

			// Any IUnit that is not a Unit is never treated as compatible.
			return false;
		} // IsCompatible

		/// <summary>
		/// Determines if this unit is equal to the other unit.
		/// </summary>
		public bool IsEqual(IUnit other)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			if (other is Unit otherUnit)
			{
				// compare hash strings of both units.
				string otherHash = otherUnit.GetEqualityHash();

				// Unlike IsCompatible, prefixes count here, so kilometre and metre are not equal.
				return string.CompareOrdinal(GetEqualityHash(), otherHash) == 0;
			}

			// Any IUnit that is not a Unit is never treated as equal.
			return false;
		} // IsEqual

		/// <summary>
		/// Multiplies this instance with the parameter instance.
		/// </summary>
		public void Multiply(BaseUnit baseUnit)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			if (baseUnits.ContainsKey(baseUnit.SymbolHash))
			{
				// Prefixes add when the same symbol is multiplied in: kilo (3) times milli (-3)
				// gives a prefix of 0.
				baseUnits[baseUnit.SymbolHash].Prefix += baseUnit.Prefix;
				// The "one" entry keeps its power at 1 so that IsEmpty can still detect it; only
				// real symbols gather power.
				if (baseUnit.SymbolHash != BaseUnit.BaseUnitSymbolOne)
				{
					baseUnits[baseUnit.SymbolHash].Power += baseUnit.Power;
				}
			}
			else
			{
				// Cloned so that later changes to this unit never alter the caller's base unit.
				baseUnits.Add(baseUnit.SymbolHash, baseUnit.Clone());
			}

			// If base unit has no more power, we remove it and transfer all
			// prefixes to the BaseUnitSymbolOne object.
			if (baseUnits[baseUnit.SymbolHash].Power == 0)
			{
				// When a symbol cancels out, its prefix moves to "one" so the scale factor stays
				// in Prefix. For example, km times 1/m leaves prefix 3 on "one".
				baseUnits[BaseUnit.BaseUnitSymbolOne].Prefix += baseUnits[baseUnit.SymbolHash].Prefix;

				// Removing it keeps cancelled symbols out of both hashes, so m*m⁻¹ compares as
				// dimensionless.
				baseUnits.Remove(baseUnit.SymbolHash);
			}
		} // Multiply

		/// <summary>
		/// Sets the prefix of a base unit in this instance.
		/// </summary>
		public void SetPrefix(string baseUnitType, int prefix)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			if (baseUnits.ContainsKey(baseUnitType))
			{
				// Symbols the unit does not hold are silently ignored.
				baseUnits[baseUnitType].Prefix = prefix;
			}
		} // SetPrefix

		#endregion

		#region Public static methods

		/// <summary>
		/// Returns the first unit from the list if all other units are BaseUnitSymbolOne, or null otherwise.
		/// </summary>
		public static IUnit GetFirstUnitOnly(IReadOnlyList<IUnit> units)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			if (units.Count == 0)
			{
				// Returns null for an empty list, the same as when a later unit is not
				// dimensionless.
				return null;
			}

			// Cloned so that the caller's first unit is never changed by later work on the result.
			IUnit combinedUnit = (Unit) units[0].Clone();

			// Index 0 is skipped; only units after the first must be dimensionless.
			for (int i = 1; i < units.Count; i++)
			{
				if (!units[i].IsEmpty())
				{
					return null;
				}
			}

			return combinedUnit;
		} // GetFirstUnitOnly

		/// <summary>
		/// Returns the unit having all the smallest prefixes from the units in the list, or null if units are incompatible.
		/// </summary>
		public static IUnit GetCommonUnit(IReadOnlyList<IUnit> units)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			if (units.Count == 0 || units.Any(x => x == null))
			{
				// Returns null for an empty list or for any null entry.
				return null;
			}

			// The result begins as a copy of the first unit and is lowered toward the smallest
			// prefix of each symbol.
			IUnit combinedUnit = (Unit) units[0].Clone();

			// we add all parameters one after another, if units are compatible.
			for (int i = 1; i < units.Count; i++)
			{
				// One incompatible unit makes the whole list fail and return null.
				if (combinedUnit.IsCompatible(units[i]))
				{
					// A dimensionless result takes on the base units of the first unit that has any.
					if (combinedUnit.IsEmpty() && !units[i].IsEmpty())
					{
						IUnit emptyUnit = combinedUnit;
						combinedUnit = (Unit) units[i].Clone();
						((Unit) combinedUnit).SetCommonUnit(emptyUnit);
						continue;
					}

					((Unit) combinedUnit).SetCommonUnit(units[i]);
				}
				else
				{
					return null;
				}
			}

			return combinedUnit;
		} // GetCommonUnit

		/// <summary>
		/// Returns the unit resulting from multiplying parameters, or null if operation can not be performed.
		/// </summary>
		public static IUnit GetMultiplicationUnit(IReadOnlyList<IUnit> units)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			if (units.Count == 0 || units.Any(x => x == null))
			{
				// Returns null for an empty list or for any null entry.
				return null;
			}

			// Working on a clone leaves the first input unit unchanged.
			IUnit combinedUnit = (Unit) units[0].Clone();
			for (int i = 1; i < units.Count; i++)
			{
				// Each base unit, "one" included, is multiplied in, so carried prefixes add up: km
				// times ms gives prefix 0 on "one" plus m·s.
				foreach (BaseUnit baseUnit in units[i].BaseUnits)
				{
					((Unit) combinedUnit).Multiply(baseUnit);
				}
			}

			return combinedUnit;
		} // GetMultiplicationUnit

		/// <summary>
		/// Returns the unit resulting from dividing parameters, or null if operation can not be performed.
		/// </summary>
		public static IUnit GetDivisionUnit(IReadOnlyList<IUnit> units)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			if (units.Count == 0 || units.Any(x => x == null))
			{
				// Returns null for an empty list or for any null entry.
				return null;
			}

			// The first unit is the dividend; every later unit divides it.
			IUnit combinedUnit = (Unit) units[0].Clone();
			for (int i = 1; i < units.Count; i++)
			{
				// Division is multiplication by each inverted base unit, so m divided by m cancels
				// to dimensionless.
				foreach (BaseUnit baseUnit in units[i].BaseUnits)
				{
					((Unit) combinedUnit).Multiply(baseUnit.Inverse());
				}
			}

			return combinedUnit;
		} // GetDivisionUnit

		/// <summary>
		/// Returns the string representation of a collection of units.
		/// </summary>
		public static string ToString(IEnumerable<IUnit> units)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			IEnumerable<string> unitStrings = units.Select(x => String.Format(Globals.InternalFormatProvider,
				"'{0}'", x));

			// Produces a quoted, comma-separated list, for example 'm', 'km*s'.
			return string.Join(", ", unitStrings);
		} // ToString

		/// <summary>
		/// Compares the current instance with another object of the same type.
		/// </summary>
		public int CompareTo(object other)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			if (other == null)
			{
				// Null sorts before any unit.
				return 1;
			}

			if (other is Unit otherUnit)
			{
				// compare hash strings of both units.
				string otherHash = otherUnit.GetEqualityHash();

				// Ordering follows the ordinal order of the equality hashes, which agrees with
				// IsEqual: 0 exactly when the units are equal.
				return string.CompareOrdinal(GetEqualityHash(), otherHash);
			}

			// Comparing against another type is an error and is never treated as unequal.
			throw new ArgumentException("Object is not a Unit");
		} // CompareTo

		#endregion

		#region Private methods

		/// <summary>
		/// If the instance contains the parameter, it sets the prefix to the lowest prefix of either.
		/// </summary>
		private void SetCommonBaseUnit(BaseUnit baseUnit)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			if (baseUnits.ContainsKey(baseUnit.SymbolHash))
			{
				// Keeps the smaller prefix, so the common unit of km and mm uses milli, and values
				// move to it without losing precision. Symbols this unit does not hold are
				// skipped.
				baseUnits[baseUnit.SymbolHash].Prefix = Math.Min(baseUnits[baseUnit.SymbolHash].Prefix, baseUnit.Prefix);
			}
		} // SetCommonBaseUnit

		/// <summary>
		/// Sets the lowest prefix of each base unit.
		/// </summary>
		private void SetCommonUnit(IUnit unit)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			foreach (BaseUnit baseUnit in unit.BaseUnits)
			{
				// Compatibility has already been checked by the caller, so both units hold the
				// same symbols.
				SetCommonBaseUnit(baseUnit);
			}
		} // SetCommonUnit

		/// <summary>
		/// Returns the string representation of this instance without the base unit prefix.
		/// </summary>
		private string GetCompatibilityHash()
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			StringBuilder hash = new StringBuilder();

			// BaseUnits comes out in sorted key order, so equal units always build the same
			// string.
			foreach (BaseUnit baseUnit in BaseUnits)
			{
				string key = baseUnit.GetCompatibilityHash();
				hash.Append(key);
				// The separator keeps neighbouring keys from running together into a false match.
				hash.Append(" ");
			}

			// The "one" entry is part of the hash, so its carried prefix or power can matter for a
			// match.
			return hash.ToString();
		} // GetCompatibilityHash

		/// <summary>
		/// Returns the string representation of this instance with the base unit prefix.
		/// </summary>
		private string GetEqualityHash()
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			StringBuilder hash = new StringBuilder();

			// Same order and separator as the compatibility hash, with prefixes included.
			foreach (BaseUnit baseUnit in BaseUnits)
			{
				string key = baseUnit.GetEqualityHash();
				hash.Append(key);
				hash.Append(" ");
			}

			return hash.ToString();
		} // GetEqualityHash

		/// <summary>
		/// Returns the string representation of this instance with prefixes.
		/// </summary>
		public override string ToString()
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			IEnumerable<string> baseUnitStrings =
				BaseUnits.Where(x => x.SymbolHash != BaseUnit.BaseUnitSymbolOne).Select(x => x.ToString());

			// The "one" entry is left out, so a dimensionless unit prints as an empty string.
			return string.Join(BaseUnitSeparator, baseUnitStrings);
		} // ToString

		#endregion
	} // Unit
} // Lorvenia.SettingConverter.Rules.Units
