namespace VelraBex.Infrastructure.Domain.DPWS
{
    public interface ITypeDefinition
    {
        string Name { get; set; }
        string Namespace { get; set; }
    }
}
