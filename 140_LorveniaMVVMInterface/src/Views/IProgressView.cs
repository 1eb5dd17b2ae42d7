namespace Lorvenia.MVVM.Interface.Views
{
    /// <summary>
    /// The window the window service shows for its view-model.
    /// </summary>
    public interface IProgressView
    {
    }
}
