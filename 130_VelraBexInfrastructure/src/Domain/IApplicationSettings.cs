namespace VelraBex.Infrastructure.Domain
{
    /// <summary>
    /// Settings of the host program, handed to the container at start.
    /// </summary>
    public interface IApplicationSettings
    {
        bool SysMode { get; }
    }
}
