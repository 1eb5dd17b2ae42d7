using VelraBex.Infrastructure.Services;

namespace VelraBex.Services
{
    /// <summary>
    /// File transfer with the device over secured FTP; the container hands it out as IFtpService.
    /// </summary>
    public class SecuredFtpService : IFtpService
    {
    }
}
