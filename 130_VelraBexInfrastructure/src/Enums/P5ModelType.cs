namespace VelraBex.Infrastructure.Enums
{
    public enum P5ModelType
    {
        Unknown,
        P52X,
        P53X
    }
}
