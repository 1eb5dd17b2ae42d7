namespace Lorvenia.MVVM.Interface.ViewModels
{
    public interface IExporterProgressViewModel : IProgressViewModel
    {
        bool? ExportSuccess { get; set; }
    }
}
