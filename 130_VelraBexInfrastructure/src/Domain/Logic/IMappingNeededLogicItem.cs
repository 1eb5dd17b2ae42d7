namespace VelraBex.Infrastructure.Domain.Logic
{
    /// <summary>
    /// A logic item that must be mapped to a signal.
    /// </summary>
    public interface IMappingNeededLogicItem : ILogicItem
    {
        bool IsDuplicated { get; }
        bool IsMapped { get; }
    }
}
