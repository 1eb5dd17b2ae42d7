namespace Studio.View.Module.Connection
{
    /// <summary>
    /// Device type of the predefined connection parameter sets that serve any device: a set
    /// written without a device type (ConnectionParameters.DeviceType 0).
    /// </summary>
    public enum DeviceModelCode
    {
        AnyPlatform = 0
    }
}
