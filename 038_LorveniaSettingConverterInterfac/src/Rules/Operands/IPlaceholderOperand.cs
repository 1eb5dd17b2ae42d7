namespace Lorvenia.SettingConverter.Interface.Rules.Operands
{
    /// <summary>
    /// A placeholder operand can be bound to another operand later on.
    /// </summary>
    public interface IPlaceholderOperand
    {
        string Name { get; set; }
    }
}
