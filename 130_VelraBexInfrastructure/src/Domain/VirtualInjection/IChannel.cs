namespace VelraBex.Infrastructure.Domain.VirtualInjection
{
    public interface IChannel
    {
        string Name { get; set; }
        string Unit { get; set; }
        int Value { get; set; }
        int Angle { get; set; }
    }
}
