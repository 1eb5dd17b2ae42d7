namespace Lorvenia.MVVM.Interface.Services
{
    public interface IWatcherService
    {
    }
}
