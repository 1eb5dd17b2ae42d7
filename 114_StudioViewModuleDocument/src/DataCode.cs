namespace Studio.View.Module.Document
{
    /// <summary>
    /// Result codes of the settings file drivers' Read: zero is success, -503 means the file did
    /// not fit in memory.
    /// </summary>
    public enum DataCode
    {
        D_OUT_OF_MEMORY = -503,
        D_SUCCESS = 0
    }
}
