namespace Lorvenia.MVVM.Interface.Services
{
    public interface IResourceService
    {
        string Get(string propertyName);
    }
}
