namespace VelraBex.Infrastructure.Domain.Logic
{
    /// <summary>
    /// A matrix signal as the logic editor sees it.
    /// </summary>
    public interface ISignal
    {
        string DbName { get; }
    }
}
