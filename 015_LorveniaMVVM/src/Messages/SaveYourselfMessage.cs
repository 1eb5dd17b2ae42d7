namespace Lorvenia.MVVM.Messages
{
    /// <summary>
    /// Asks every open project to save itself.
    /// </summary>
    public class SaveYourselfMessage
    {
    }
}
