namespace Studio.Data.Facade
{
    /// <summary>
    /// Result of a driver file operation such as Read(): 0 is success.
    /// </summary>
    public enum ReturnValue
    {
        OK = 0,
        // Events download: no events on the device, an empty file, a cancelled download
        NOTHING_TO_UPLOAD = 100,
        FILE_EMPTY = 101,
        CANCEL = 102
    }
}
