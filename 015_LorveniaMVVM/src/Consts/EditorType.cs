/*
 * Lists four editor kinds: Basic, Condition, Value and Variable.
 */
namespace Lorvenia.MVVM.Consts
{
    public enum EditorType
    {
        Basic,
        Condition,
        Value,
        Variable
    }
}
