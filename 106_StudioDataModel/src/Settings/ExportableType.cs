using System;

namespace Studio.Data.Model.Settings
{
    /// <summary>
    /// Тип атрибутов выгружаемой уставки
    /// </summary>
    [Flags]
    public enum SettingAttributes
    {
        /// <summary>
        /// Без атрибутов
        /// </summary>
        Undefined = 0x00000001,
        /// <summary>
        /// Переполнена
        /// </summary>
        Overflowed       = 0x00000002,
        /// <summary>
        /// Не измерена
        /// </summary>
        NotMeasured      = 0x00000004,
        /// <summary>
        /// Блокирована
        /// </summary>
        Blocked          = 0x00000008,

        /// <summary>
        /// F-номер
        /// </summary>
        FNumberCell = 0x00000010,
        /// <summary>
        /// Версия ПО
        /// </summary>
        SoftwareVersionCell = 0x00000020,
        /// <summary>
        /// Номер заказа
        /// </summary>
        OrderNumberCell = 0x00000040,
        /// <summary>
        /// Управление выключателем
        /// </summary>
        BreakerControlCell = 0x00000080,
        /// <summary>
        /// Адрес
        /// </summary>
        AddressCell = 0x00000100,
        /// <summary>
        /// Перенос уставок
        /// </summary>
        SettingTransferCell = 0x00000200,

        /// <summary>
        /// Исключение отдельной защиты из выгрузки
        /// </summary>
        Excluded         = 0x00000400,
        /// <summary>
        /// Пароль
        /// </summary>
        PasswordCell = 0x00000800,
        /// <summary>
        /// Всегда видимая уставка
        /// </summary>
        AlwaysVisible    = 0x00001000,
        /// <summary>
        /// Уставка отображается только если включено отображение тестовых уставок
        /// </summary>
        TestVisible      = 0x00002000
    }

    /// <summary>
    /// Тип выгружаемой уставки
    /// </summary>
    public enum SettingType
    {
        /// <summary>
        /// Неопределённый тип
        /// </summary>
        Undefined,
        /// <summary>
        /// Текстовая уставка
        /// </summary>
        Text,
        /// <summary>
        /// Уставка с плавающей точкой
        /// </summary>
        AnalogueFloatingPoint,
        /// <summary>
        /// Целочисленная уставка
        /// </summary>
        AnalogueInteger,
        /// <summary>
        /// Уставка в формате даты/времени
        /// </summary>
        AnalogueDateTime,
        /// <summary>
        /// Уставка IP-адреса
        /// </summary>
        AnalogueIpAddress,
        /// <summary>
        /// Уставка - строка, выбранная из таблица вариантов
        /// </summary>
        SelectionTable,
        /// <summary>
        /// Уставка с отдельными Boolean флагами
        /// </summary>
        BinaryFlags,
        /// <summary>
        /// Уставка-процедура
        /// </summary>
        Procedure,
        /// <summary>
        /// Таблица конфигурации
        /// </summary>
        ConfigurationTable,
        /// <summary>
        /// Уставка логики
        /// </summary>
        Logic,
        /// <summary>
        /// Уставка-процедура DNP
        /// </summary>
        DnpProcedure,
        /// <summary>
        /// Уставка события
        /// </summary>
        AnalogueEvent,
        /// <summary>
        /// Табличная уставка события
        /// </summary>
        TableEvent,
        /// <summary>
        /// Уставка сброса
        /// </summary>
        Reset,
        /// <summary>
        /// Составная уставка
        /// </summary>
        Complex
    };
}
