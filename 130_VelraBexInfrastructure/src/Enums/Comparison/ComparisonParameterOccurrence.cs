namespace VelraBex.Infrastructure.Enums.Comparison
{
    public enum ComparisonParameterOccurrence
    {
        Both,
        BothExist,
        Left,
        LeftOnly,
        OnlyOnLeft,
        Right,
        RightOnly,
        OnlyOnRight
    }
}
