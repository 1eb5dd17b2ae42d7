namespace Studio.Data.Model
{
    /// <summary>
    /// Интерфейс объекта, поддерживаемость которого определяется пользователем извне и для которого можно проводить
    /// валидацию данных.
    /// </summary>
    public interface IValidable
    {
        /// <summary>
        /// Элемент поддерживается
        /// </summary>
        bool IsSupported { get; set; }
        /// <summary>
        /// Признак того, что выполнялась валидация данных
        /// </summary>
        bool IsValidated { get; set; }
    }
}
