namespace Studio.Data.Model
{
  /// <summary>   
  /// Интерфейс, поддерживаемый элементами, к которым
  /// может применяться паттерн Посетитель.
  /// </summary>
  public interface IVisitable
  {
    /// <summary>
    /// Вызывает обработку данного элемента заданным посетителем.
    /// </summary>
    /// <param name="visitor">Посетитель</param>
    void Accept(IVisitor visitor);
  }
}
