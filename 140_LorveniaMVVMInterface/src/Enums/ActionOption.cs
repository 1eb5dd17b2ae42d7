namespace Lorvenia.MVVM.Interface.Enums
{
    public enum ActionOption
    {
        None,
        Ok,
        OkCancel,
        Yes,
        No,
        YesNo,
        YesCancel,
        YesNoCancel
    }
}
