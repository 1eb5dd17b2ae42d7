namespace Studio.Tools.CCT.Communication
{
  /// <summary>
  /// How the curve tool reaches a device.
  /// </summary>
  public enum ConnectionType
  {
    Courier = 0,
  }
}
