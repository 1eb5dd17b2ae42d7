namespace VelraBex.Infrastructure.Enums.Comparison
{
    public enum ComparisonStatus
    {
        Same,
        Different,
        Left,
        Right,
        ExistsOnlyOnLeft,
        ExistsOnlyOnRight,
        LeftSirenOnly,
        RightSirenOnly
    }
}
