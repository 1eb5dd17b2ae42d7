namespace VelraBex.Infrastructure.Enums
{
    public enum TaskAddingMode
    {
        Normal,
        LastTaskImportance
    }
}
