namespace Studio.Data.Model
{
  /// <summary>
  /// Protocol ids DeviceUtilities compares device protocols with: IEC-103 devices, and the IED devices of the E-Pro line (P3, P5).
  /// </summary>
  public enum ProtocolIdEnum
  {
    IEC103 = ProtocolTypeEnum.IEC103,
    IED = ProtocolTypeEnum.VelraBex
  }
}
