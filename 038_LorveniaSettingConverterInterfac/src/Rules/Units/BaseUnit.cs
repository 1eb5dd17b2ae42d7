/*
 * Holds one factor of a unit: a symbol, a hash key for matching, a power-of-ten prefix exponent
 * and a power. Prefix and Power stay mutable after construction. Two string keys are built from
 * these values: a compatibility key that ignores the prefix and an equality key that includes it.
 * ToString joins the prefix symbol, the symbol and the power.
 */
using System.Collections.Generic;

namespace Lorvenia.SettingConverter.Interface.Rules.Units
{
    public class BaseUnit
    {
        #region Fields

        private const string HashFormat = "{0},{1},{2}";

        private const string GenericPrefixFormat = "10^{0}";
        private const string GenericPowerFormat = "^{0}";

        private const string UnitFormat = "{0}{1}{2}";

        #endregion Fields

        #region Properties

        public string Symbol { get; }

        public string SymbolHash { get; }

        public bool Predefined { get; }

        public int Prefix { get; set; }

        public int Power { get; set; }

        #endregion Properties

        #region Constructors

        public BaseUnit(string symbol, string symbolHash, bool predefined, int prefix, int power)
        {
            Symbol = symbol;
            SymbolHash = symbolHash;
            Predefined = predefined;
            Prefix = prefix;
            Power = power;
        }

        /// <summary>
        /// Uses the hash as the display symbol as well, and marks the unit as predefined.
        /// </summary>
        public BaseUnit(string symbolHash, int prefix, int power) : this(symbolHash, symbolHash, true, prefix, power)
        {
        }

        public BaseUnit(string symbolHash, int prefix) : this(symbolHash, symbolHash, true, prefix, DefaultPower)
        {
        }

        #endregion Constructors

        #region Public methods

        /// <summary>
        /// Because Prefix and Power are settable, a copy lets one unit change without affecting the
        /// other. All five values carry over.
        /// </summary>
        public BaseUnit Clone()
        {
            return new BaseUnit(Symbol, SymbolHash, Predefined, Prefix, Power);
        }

        /// <summary>
        /// Always negates the prefix, and negates the power except when SymbolHash equals
        /// BaseUnitSymbolOne. For example, prefix 3 with power 2 becomes prefix -3 with power -2.
        /// </summary>
        public BaseUnit Inverse()
        {
            return SymbolHash != BaseUnitSymbolOne
                ? new BaseUnit(Symbol, SymbolHash, Predefined, -Prefix, -Power)
                : new BaseUnit(Symbol, SymbolHash, Predefined, -Prefix, Power);
        }

        #endregion Public methods

        #region Static methods

        /// <summary>
        /// Every BaseUnitPrefix member has an entry, so null is returned only for a cast integer
        /// outside the enum, such as (BaseUnitPrefix)5.
        /// </summary>
        public static string GetPrefixSymbol(BaseUnitPrefix prefix)
        {
            return !PrefixSymbols.ContainsKey(prefix) ? null : PrefixSymbols[prefix];
        }

        #endregion Static methods

        #region Public methods

        /// <summary>
        /// Substitutes DefaultPrefix for the unit's own prefix, so symbol hash m at power 1 gives
        /// "m,0,1" for both prefix 3 and prefix -3. The power must still match.
        /// </summary>
        public string GetCompatibilityHash()
        {
            return string.Format(HashFormat, SymbolHash, DefaultPrefix, Power);
        }

        /// <summary>
        /// Keeps the actual prefix, so the same two units give "m,3,1" and "m,-3,1" and are not
        /// equal.
        /// </summary>
        public string GetEqualityHash()
        {
            return string.Format(HashFormat, SymbolHash, Prefix, Power);
        }

        public override string ToString()
        {
            // Concatenate the various components of the base unit:
            // prefix + symbol + power
            var prefix = System.Enum.IsDefined(typeof(BaseUnitPrefix), Prefix)
                ? PrefixSymbols[(BaseUnitPrefix) Prefix]
                : string.Format(GenericPrefixFormat, Prefix);
            var symbol = Symbol;
            var power = Power != DefaultPower ? string.Format(GenericPowerFormat, Power) : string.Empty;
            // Example: Prefix 3, Symbol m and Power 2 give "km^2". Prefix 4 with Power 1 is not an
            // enum value, so it gives "10^4m".
            return string.Format(UnitFormat, prefix, symbol, power);
        }

        #endregion Public methods

        #region Fields

        public static readonly string BaseUnitSymbolOne = string.Empty;
        public static readonly string BaseUnitSymbolHour = "h";

        private static readonly Dictionary<BaseUnitPrefix, string> PrefixSymbols = new Dictionary<BaseUnitPrefix, string>
        {
            {BaseUnitPrefix.None, string.Empty},
            {BaseUnitPrefix.Yocto, "y"},
            {BaseUnitPrefix.Zepto, "z"},
            {BaseUnitPrefix.Atto, "a"},
            {BaseUnitPrefix.Femto, "f"},
            {BaseUnitPrefix.Pico, "p"},
            {BaseUnitPrefix.Nano, "n"},
            {BaseUnitPrefix.Micro, "u"},
            {BaseUnitPrefix.Milli, "m"},
            {BaseUnitPrefix.Centi, "c"},
            {BaseUnitPrefix.Deci, "d"},
            {BaseUnitPrefix.Deca, "da"},
            {BaseUnitPrefix.Hecto, "h"},
            {BaseUnitPrefix.Kilo, "k"},
            {BaseUnitPrefix.Mega, "M"},
            {BaseUnitPrefix.Giga, "G"},
            {BaseUnitPrefix.Tera, "T"},
            {BaseUnitPrefix.Peta, "P"},
            {BaseUnitPrefix.Exa, "E"},
            {BaseUnitPrefix.Zetta, "Z"},
            {BaseUnitPrefix.Yotta, "Y"}
        };

        /// <summary>
        /// DefaultPrefix fills the prefix slot of the compatibility hash. DefaultPower is the power
        /// that ToString omits and that the shortest constructor supplies.
        /// </summary>
        public static readonly int DefaultPrefix = 0;
        public static readonly int DefaultPower = 1;

        #endregion Fields
    }
}
