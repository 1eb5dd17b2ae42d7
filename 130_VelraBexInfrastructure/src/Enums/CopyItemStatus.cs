namespace VelraBex.Infrastructure.Enums
{
    /// <summary>
    /// Whether one value can be copied or converted, and why not; the names other than ALLOW are
    /// the endings of the copy messages.
    /// </summary>
    public enum CopyItemStatus
    {
        ALLOW,
        NoChanges,
        DifferentRangeType,
        DifferentValueLength,
        InvalidValue,
        NonEnumMember,
        NoTargetItem,
        ReadOnly,
        ConvertedWithWarning
    }
}
