namespace VelraBex.Infrastructure.Domain.Logic
{
    /// <summary>
    /// A directed link from In to Out.
    /// </summary>
    public interface IConnection
    {
        int Index { get; }
        ILogicItem In { get; }
        ILogicItem Out { get; }
        ILogicItem ReferenceTo(ILogicItem pointOfView);
    }
}
