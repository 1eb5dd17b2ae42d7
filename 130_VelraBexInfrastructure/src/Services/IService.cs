namespace VelraBex.Infrastructure.Services
{
    /// <summary>
    /// Marker of the services the container registers.
    /// </summary>
    public interface IService
    {
    }
}
