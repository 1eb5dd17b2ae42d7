namespace Lorvenia.MVVM.Interface.ViewModels
{
    /// <summary>
    /// The main window: the open projects, the start page and the log.
    /// </summary>
    public interface IMainViewModel
    {
    }
}
