namespace VelraBex.Infrastructure.Services
{
    public interface IConnectionService : IService
    {
    }
}
