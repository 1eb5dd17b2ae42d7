namespace Lorvenia.MVVM.Interface.Enums
{
    public enum ActionType
    {
        Info,
        Question,
        Warning,
        Error
    }
}
