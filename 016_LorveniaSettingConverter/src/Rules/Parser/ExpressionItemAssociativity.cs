/*
 * Direction in which operators of equal precedence group; None is 0, the default value.
 */
#region ========================================================================= USING =====================================
#endregion

namespace Lorvenia.SettingConverter.Rules.Parser
{
    public enum ExpressionItemAssociativity
    {
        None,
        Left,
        Right
    }
}
