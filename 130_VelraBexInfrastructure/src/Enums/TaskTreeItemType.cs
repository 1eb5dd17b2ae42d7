namespace VelraBex.Infrastructure.Enums
{
    public enum TaskTreeItemType
    {
        Info,
        Success,
        Warning,
        Error
    }
}
