namespace Lorvenia.MVVM.Interface.Services
{
    public interface IProjectResolverService
    {
    }
}
