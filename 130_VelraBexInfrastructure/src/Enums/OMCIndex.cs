namespace VelraBex.Infrastructure.Enums
{
    /// <summary>
    /// Value index of an OMC (object, measurement, control) item.
    /// </summary>
    public enum OMCIndex
    {
        FUNCTION_INDEX = 0
    }
}
