namespace VelraBex.Infrastructure.Domain.Connection
{
    public interface IConnectionParameter
    {
    }
}
