namespace Studio.Data.Model.Settings
{
    /// <summary>
    /// Интерфейс для работы с выгружаемой уставкой
    /// </summary>
    public interface IExportableSetting
    {
        /// <summary>
        /// Выгрузка параметров из объекта
        /// </summary>
        ExportableParameters ExportParameters();

        /// <summary>
        /// Тип атрибутов выгружаемой уставки
        /// </summary>
        SettingAttributes ExportAttributes{ get;}

        /// <summary>
        /// Тип выгружаемой уставки
        /// </summary>
        SettingType ExportType { get; }
    }
}
