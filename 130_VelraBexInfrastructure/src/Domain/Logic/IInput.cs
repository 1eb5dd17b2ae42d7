namespace VelraBex.Infrastructure.Domain.Logic
{
    public interface IInput : IMappingNeededLogicItem
    {
    }
}
