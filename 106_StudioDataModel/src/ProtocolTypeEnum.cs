namespace Studio.Data.Model
{
  /// <summary>
  /// Тип протокола
  /// </summary>
  public enum ProtocolTypeEnum
  {
    /// <summary>
    /// Начальное значение
    /// </summary>
    Init = -1,
    /// <summary>
    /// Неопределенный тип
    /// </summary>
    Unknown = 0,
    /// <summary>
    /// Протокол Courier
    /// </summary>
    Courier,
    /// <summary>
    /// Протокол Modbus
    /// </summary>
    Modbus,
    /// <summary>
    /// Протокол МЭК-60870-5-103
    /// </summary>
    IEC103,
    /// <summary>
    /// Протокол МЭК-61850
    /// </summary>
    IEC61850,
    /// <summary>
    /// Протокол МЭК-60870-5-103 от платформы
    /// </summary>
    IEC103ExtPlatform,
    /// <summary>
    /// Протокол VelraBex
    /// </summary>
    VelraBex,
    /// <summary>
    /// Количество типов
    /// </summary>
    NumberOfTypes,
    // Names the other parts use: the same protocols under their names, then the protocols counted after NumberOfTypes
    Iec103 = IEC103,
    IEC103EVM = IEC103,
    IEC103DotNet = IEC103,
    CEI103 = IEC103,
    B_103 = IEC103,
    COURIER = Courier,
    MODBUS = Modbus,
    ModBus = Modbus,
    Iec61850 = IEC61850,
    IEC870_5_103 = IEC103ExtPlatform,
    M_Socket = VelraBex,
    Undefined = Unknown,
    UserProtocol = NumberOfTypes + 1,
    B_103_1_1,
    IEC101main,
    WithoutIED,
    ETHERNET,
    Any,
    M,
    P
  };
}
