namespace Lorvenia.MVVM.Interface.ViewModels
{
    public interface IValidationProgressViewModel : IProgressViewModel
    {
        bool? ValidationSuccess { get; set; }
    }
}
