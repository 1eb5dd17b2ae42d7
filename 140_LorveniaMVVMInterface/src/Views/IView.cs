namespace Lorvenia.MVVM.Interface.Views
{
    /// <summary>
    /// A window shown over a view-model.
    /// </summary>
    public interface IView
    {
        object DataContext { get; set; }
    }
}
