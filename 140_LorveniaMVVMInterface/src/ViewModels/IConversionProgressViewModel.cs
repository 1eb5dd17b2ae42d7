namespace Lorvenia.MVVM.Interface.ViewModels
{
    public interface IConversionProgressViewModel : IProgressViewModel
    {
        bool? ConversionSuccess { get; set; }

        string ReportFilePath { get; set; }
    }
}
