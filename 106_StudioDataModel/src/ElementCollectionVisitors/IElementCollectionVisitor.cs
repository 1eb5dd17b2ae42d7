namespace Studio.Data.Model.ElementCollectionVisitors
{
  /// <summary>
  /// Интерфейс посетителя, взаимодействующего с коллекцией элементов
  /// </summary>
  public interface IElementCollectionVisitor
  {
    /// <summary>
    /// Возвращает true, если элемент получившейся коллекции должен
    /// оказаться в исходной, иначе он удаляется из исходной коллекции
    /// </summary>
    /// <param name="collection">Исходная коллекция</param>
    /// <param name="element">Проверяемый элемент получившейся коллекции</param>
    bool CheckCompatibility(IElementCollection collection, IElement element);
  }
}
