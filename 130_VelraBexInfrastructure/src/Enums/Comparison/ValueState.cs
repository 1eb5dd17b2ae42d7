namespace VelraBex.Infrastructure.Enums.Comparison
{
    /// <summary>
    /// State of one matrix cell.
    /// </summary>
    public enum ValueState
    {
        None,
        Empty,
        Value,
        Slot,
        RemoveWire,
        Value1,
        Value2,
        Value3
    }
}
