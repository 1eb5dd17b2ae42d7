/*
 * Indexed list operand with a read-only view of all values, typed reads and text writes per index,
 * and a membership test by string.
 */
using System.Collections.Generic;

namespace Lorvenia.SettingConverter.Interface.Rules.Operands
{
    public interface IVectorOperand : IOperand
    {
        IReadOnlyCollection<string> GetValues();

        string GetValue(int index);

        bool SetValue(int index, string value);

        int GetIntValue(int index);

        uint GetUIntValue(int index);

        double GetDoubleValue(int index);

        bool Contains(string value);
    }
}
