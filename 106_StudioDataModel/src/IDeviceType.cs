namespace Studio.Data.Model
{
    /// <summary>
    /// Interface for the elements that have DeviceType property.
    /// </summary>
    public interface IDeviceType
    {
        /// <summary>
        /// Device type property which stores the usage of an interpreter.
        /// </summary>
        int DeviceType { get; }
    }
}
