namespace Lorvenia.MVVM.Interface.Base
{
    public interface IClosable
    {
        void Close();
    }
}
