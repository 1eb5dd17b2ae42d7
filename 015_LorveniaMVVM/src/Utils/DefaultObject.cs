using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Rules;
using Lorvenia.SettingConverter.SettingFiles.Matrices;

namespace Lorvenia.MVVM.Utils
{
    /// <summary>
    /// New, empty rule objects for the mapping editor: a rule always holds ("true"), with an
    /// empty result or an unset connection. Every read gives a new object.
    /// </summary>
    public static class DefaultObject
    {
        public static SettingRuleSubset SettingRuleSubset => new SettingRuleSubset(RuleSubsetType.Rule);

        public static SettingRule SettingRule => new SettingRule(RuleType.Strict,
            ExpressionFactory.CreateUnaryOperation(OperandType.Condition, ExpressionFactory.CreateBoolValue("true")) as IBoolScalarOperand,
            ExpressionFactory.CreateUnaryOperation(OperandType.Result, ExpressionFactory.CreateValue(null)) as IScalarOperand,
            0, string.Empty, string.Empty);

        public static MatrixRuleSubset MatrixRuleSubset => new MatrixRuleSubset(RuleSubsetType.Rule);

        public static MatrixRule MatrixRule => new MatrixRule(RuleType.Strict,
            ExpressionFactory.CreateUnaryOperation(OperandType.Condition, ExpressionFactory.CreateBoolValue("true")) as IBoolScalarOperand,
            new MatrixConnection(string.Empty, string.Empty, MatrixConnectionType.Unknown), string.Empty, string.Empty);
    }
}
