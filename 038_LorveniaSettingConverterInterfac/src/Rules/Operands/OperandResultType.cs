/*
 * One member per operand kind: bool scalar, scalar, vector, map, variable and unit.
 */
namespace Lorvenia.SettingConverter.Interface.Rules.Operands
{
    public enum OperandResultType
    {
        BoolScalar,
        Scalar,
        Vector,
        Map,
        Variable,
        Unit
    }
}
