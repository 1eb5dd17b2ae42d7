namespace VelraBex.Infrastructure.Enums.Comparison
{
    public enum ComparisonParameterType
    {
        Value,
        Boolean,
        Header
    }
}
