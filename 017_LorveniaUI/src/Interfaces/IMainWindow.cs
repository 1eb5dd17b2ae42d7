namespace Lorvenia.UI.Interfaces
{
    /// <summary>
    /// The main window of the program.
    /// </summary>
    public interface IMainWindow
    {
    }
}
