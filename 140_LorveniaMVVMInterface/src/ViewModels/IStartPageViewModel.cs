namespace Lorvenia.MVVM.Interface.ViewModels
{
    /// <summary>
    /// The start page: the recently opened projects.
    /// </summary>
    public interface IStartPageViewModel
    {
    }
}
