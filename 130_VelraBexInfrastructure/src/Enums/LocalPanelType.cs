namespace VelraBex.Infrastructure.Enums
{
    public enum LocalPanelType
    {
        Unknown,
        P3,
        P5
    }
}
