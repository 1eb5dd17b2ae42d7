namespace Lorvenia.MVVM.Interface.Services
{
    public interface ISystemService
    {
        void OpenAndShowInFolder(string path);
    }
}
