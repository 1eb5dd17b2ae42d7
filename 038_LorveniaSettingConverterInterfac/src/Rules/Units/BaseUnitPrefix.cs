/*
 * Assigns each SI prefix its power-of-ten exponent, from Yocto at -24 to Yotta at 24. BaseUnit
 * stores its prefix as this int exponent and prints any value outside the enum in 10^n form.
 */
namespace Lorvenia.SettingConverter.Interface.Rules.Units
{
    /// <summary>
    /// Specifies the predefined base unit prefixes that are allowed.
    /// </summary>
    public enum BaseUnitPrefix
    {
        Yocto = -24,
        Zepto = -21,
        Atto = -18,
        Femto = -15,
        Pico = -12,
        Nano = -9,
        Micro = -6,
        Milli = -3,
        Centi = -2,
        Deci = -1,
        None = 0,
        Deca = 1,
        Hecto = 2,
        Kilo = 3,
        Mega = 6,
        Giga = 9,
        Tera = 12,
        Peta = 15,
        Exa = 18,
        Zetta = 21,
        Yotta = 24
    }
}
