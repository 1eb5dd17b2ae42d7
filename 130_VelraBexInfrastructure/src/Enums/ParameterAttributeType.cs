namespace VelraBex.Infrastructure.Enums
{
    public enum ParameterAttributeType
    {
        Name,
        Description
    }
}
