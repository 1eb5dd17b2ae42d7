namespace Studio.Tools.CCT.Communication
{
  /// <summary>
  /// The device a curve is sent to or read from: how it is reached and its Courier address.
  /// The serial link itself is set up in the Courier options (CommunicationsLib).
  /// </summary>
  public class ConnectionParameters
  {
    public ConnectionType ConnectionType { get; set; }
    public int DeviceAddress { get; set; }
  }
}
