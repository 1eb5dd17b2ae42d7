namespace VelraBex.Infrastructure.Domain.Logic
{
    public interface ILogicOutput : IMappingNeededLogicItem
    {
    }
}
