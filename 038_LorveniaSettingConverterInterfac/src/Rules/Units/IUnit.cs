using System.Collections.Generic;

namespace Lorvenia.SettingConverter.Interface.Rules.Units
{
    /// <summary>
    /// A product of base units with a prefix common to all of them; GetMultiplier gives the factor
    /// for converting to another unit.
    /// </summary>
    public interface IUnit
    {
        #region Properties

        // Complete multiplication chain of base units.
        IEnumerable<BaseUnit> BaseUnits { get; }

        // Common prefix for all base units.
        int Prefix { get; }

        #endregion Properties

        #region Methods

        IUnit Clone();

        IUnit Inverse();

        bool IsEmpty();

        double GetMultiplier(IUnit unit);

        bool IsCompatible(IUnit unit);

        bool IsEqual(IUnit unit);

        #endregion Methods
    }
}
