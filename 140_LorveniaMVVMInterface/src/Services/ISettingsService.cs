namespace Lorvenia.MVVM.Interface.Services
{
    public interface ISettingsService
    {
        object Get(string propertyName);
    }
}
