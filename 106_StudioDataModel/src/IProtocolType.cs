namespace Studio.Data.Model
{
  /// <summary>
  /// Интерфейс объекта с типом протокола
  /// </summary>
  public interface IProtocolType
  {
    /// <summary>
    /// Тип протокола 
    /// </summary>
    int ProtocolType { get; }    
  }
}
