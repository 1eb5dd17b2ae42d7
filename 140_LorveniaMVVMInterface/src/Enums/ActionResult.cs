namespace Lorvenia.MVVM.Interface.Enums
{
    public enum ActionResult
    {
        None,
        Ok,
        Cancel,
        Yes,
        No
    }
}
