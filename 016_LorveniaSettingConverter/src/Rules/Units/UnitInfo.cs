using System.Collections.Generic;

namespace Lorvenia.SettingConverter.Rules.Units
{
	/// <summary>
	/// Defines the UnitInfo class.
	/// </summary>
	public class UnitInfo
	{
		#region Public accessors

		/// <summary>
		/// Gets the base units.
		/// </summary>
		public IReadOnlyList<Interface.Rules.Units.BaseUnit> BaseUnits { get; }

		#endregion

		#region Constructors
		// -------------------------------------------------------------------------------------------
		// Constructors
		// -------------------------------------------------------------------------------------------

        /// <summary>
        /// Initializes a new instance of the <see cref="UnitInfo"/> class.
        /// </summary>
        public UnitInfo(IEnumerable<Interface.Rules.Units.BaseUnit> baseUnits)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			BaseUnits = new List<Interface.Rules.Units.BaseUnit>(baseUnits);
		} // UnitInfo

		#endregion
	} // UnitInfo
} // Lorvenia.SettingConverter.Rules.Units
