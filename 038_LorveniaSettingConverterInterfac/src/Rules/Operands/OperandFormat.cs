namespace Lorvenia.SettingConverter.Interface.Rules.Operands
{
    /// <summary>
    /// Specifies the predefined formats available for string conversion.
    /// </summary>
    public enum OperandFormat
    {
        /// <summary>
        /// Output styles for IOperand.ToFormattedString.
        /// </summary>
        Generic,
        Preview,
        ReportFullNames,
        ReportIdentifiers,
        ValueAndUnit
    }
}
