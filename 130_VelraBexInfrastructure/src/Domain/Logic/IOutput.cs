namespace VelraBex.Infrastructure.Domain.Logic
{
    public interface IOutput : IMappingNeededLogicItem
    {
    }
}
