namespace VelraBex.Infrastructure.Enums.Comparison
{
    public enum MatrixConnectionType
    {
        None,
        NoConnection,
        Empty,
        Active,
        Latched,
        Slot,
        Value,
        Value1,
        Value2,
        Value3
    }
}
