namespace Lorvenia.MVVM.Interface.ViewModels
{
    /// <summary>
    /// The window the window service shows for its view-model.
    /// </summary>
    public interface IMatrixPickerView
    {
    }
}
