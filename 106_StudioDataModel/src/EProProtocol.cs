namespace Studio.Data.Model
{
  /// <summary>
  /// Protocol id of E-Pro devices (the VelraBex driver), as an int constant for comparisons and switches over DataDevice.ProtocolType.
  /// </summary>
  public static class EProProtocol
  {
    public const int EPro = (int)ProtocolTypeEnum.VelraBex;
  }
}
