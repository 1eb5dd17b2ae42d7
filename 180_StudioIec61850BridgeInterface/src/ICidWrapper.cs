namespace Studio.Iec61850Bridge.Interface
{
    /// <summary>
    /// Edition 2 configuration files (CID); the driver reaches the device through ICommons.
    /// </summary>
    public interface ICidWrapper : ICommons
    {
    }
}
