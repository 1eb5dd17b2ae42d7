namespace Lorvenia.MVVM.Messages
{
    /// <summary>
    /// Asks the selected project to save itself under a new name.
    /// </summary>
    public class SaveAsActiveProjectMessage
    {
    }
}
