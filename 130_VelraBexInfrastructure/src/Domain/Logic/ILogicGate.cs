namespace VelraBex.Infrastructure.Domain.Logic
{
    public interface ILogicGate : ILogicItem
    {
    }
}
