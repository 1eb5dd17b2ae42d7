namespace Studio.Data.Model
{
  /// <summary>
  /// Protocol id of IEC-103 devices, as an int constant for comparisons and switches over DataDevice.ProtocolType.
  /// </summary>
  public static class IEC103Protocol
  {
    public const int IEC103 = (int)ProtocolTypeEnum.IEC103;
  }
}
