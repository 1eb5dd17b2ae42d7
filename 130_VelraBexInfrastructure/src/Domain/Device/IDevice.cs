namespace VelraBex.Infrastructure.Domain.Device
{
    /// <summary>
    /// A relay, connected or read from a configuration file.
    /// </summary>
    public interface IDevice
    {
        string Name { get; }
    }
}
