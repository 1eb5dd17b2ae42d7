namespace Studio.View.Module.Courier
{
    /// <summary>
    /// How much of a device the detached target device of a conversion shows; the conversions
    /// create it fully visible.
    /// </summary>
    public enum VISIBILITY
    {
        VISIBILITY_FULL = 0
    }
}
