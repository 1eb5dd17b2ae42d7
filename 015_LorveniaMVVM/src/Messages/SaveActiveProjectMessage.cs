namespace Lorvenia.MVVM.Messages
{
    /// <summary>
    /// Asks the selected project to save itself.
    /// </summary>
    public class SaveActiveProjectMessage
    {
    }
}
