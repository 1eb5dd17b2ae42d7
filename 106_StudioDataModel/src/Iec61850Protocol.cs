namespace Studio.Data.Model
{
  /// <summary>
  /// Protocol id of IEC-61850 devices, as an int constant for comparisons and switches over DataDevice.ProtocolType.
  /// </summary>
  public static class Iec61850Protocol
  {
    public const int IEC61850 = (int)ProtocolTypeEnum.IEC61850;
  }
}
