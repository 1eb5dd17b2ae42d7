namespace Lorvenia.MVVM.Interface.ViewModels
{
    public interface IEditorViewModel
    {
        bool Canceled { get; set; }

        string Text { get; set; }
    }
}
