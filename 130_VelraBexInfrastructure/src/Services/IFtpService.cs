namespace VelraBex.Infrastructure.Services
{
    public interface IFtpService : IService
    {
    }
}
