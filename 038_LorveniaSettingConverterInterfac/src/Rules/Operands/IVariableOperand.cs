/*
 * Operand that refers to a setting item by IItemId and carries an existence flag.
 */
using Lorvenia.SettingConverter.Interface.SettingFiles;

namespace Lorvenia.SettingConverter.Interface.Rules.Operands
{
    public interface IVariableOperand : IOperand
    {
        IItemId Id { get; }

        bool Exists { get; }
    }
}
