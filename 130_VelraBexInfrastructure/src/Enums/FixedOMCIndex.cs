namespace VelraBex.Infrastructure.Enums
{
    public enum FixedOMCIndex
    {
        CONNECTION_INDEX = 1
    }
}
