namespace VelraBex.Infrastructure.Enums
{
    public enum CopyItemStatus
    {
        ALLOW,
        SAME,
        NO_DESTINATION,
        TOOLONG,
        WARNING_OMC
    }
}
