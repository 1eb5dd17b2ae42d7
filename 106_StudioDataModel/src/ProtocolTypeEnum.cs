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
    NumberOfTypes
  };
}
