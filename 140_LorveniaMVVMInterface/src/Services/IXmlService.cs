namespace Lorvenia.MVVM.Interface.Services
{
    public interface IXmlService
    {
        T Load<T>(string filePath);

        void Save<T>(T value, string filePath);

        string Serialize<T>(T value);

        T Deserialize<T>(string text);
    }
}
