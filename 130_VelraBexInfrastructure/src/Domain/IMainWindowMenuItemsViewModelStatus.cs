namespace VelraBex.Infrastructure.Domain
{
    public interface IMainWindowMenuItemsViewModelStatus
    {
    }
}
