namespace Lorvenia.MVVM.Interface.ViewModels
{
    public interface IGeneralMappingViewModel : ISelectableViewModel
    {
        IInputManagementViewModel InputManagementViewModel { get; set; }

        string TemporaryDirectory { get; set; }
    }
}
