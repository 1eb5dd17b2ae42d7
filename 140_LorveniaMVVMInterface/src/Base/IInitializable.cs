namespace Lorvenia.MVVM.Interface.Base
{
    public interface IInitializable
    {
        void Initialize(params object[] parameters);
    }
}
