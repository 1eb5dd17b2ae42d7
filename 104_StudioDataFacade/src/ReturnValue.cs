namespace Studio.Data.Facade
{
    /// <summary>
    /// Result of a driver file operation such as Read(): 0 is success.
    /// </summary>
    public enum ReturnValue
    {
        OK = 0
    }
}
