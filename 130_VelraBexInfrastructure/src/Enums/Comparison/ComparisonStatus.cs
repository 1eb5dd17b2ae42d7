namespace VelraBex.Infrastructure.Enums.Comparison
{
    /// <summary>
    /// Result of comparing an item of two configurations; while comparing, Left and Right also
    /// tell which side's values are being read (the matrix comparison calls them
    /// ExistsOnlyOnLeft and ExistsOnlyOnRight).
    /// </summary>
    public enum ComparisonStatus
    {
        Same,
        Different,
        Left,
        Right,
        LeftSirenOnly,
        RightSirenOnly,

        ExistsOnlyOnLeft = Left,
        ExistsOnlyOnRight = Right
    }
}
