namespace Studio.Data.Model.Settings
{
    /// <summary>
    /// Интерфейс для работы с загружаемой уставкой
    /// </summary>
    public interface IImportableSetting
    {
        /// <summary>
        /// Загрузка параметров в объект. Возвращает Булевое значение, показывающее успешно ли были загружены параметры.
        /// </summary>
        /// <param name="importableParameters">Загружаемые параметры объекта</param>
        bool ImportParameters(ImportableParameters importableParameters);
    }
}
