using System;

namespace Studio.Data.Model.Settings
{
    /// <summary>
    /// Тип атрибутов выгружаемой уставки
    /// </summary>
    [Flags]
    public enum SettingAttributes : long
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
        TestVisible      = 0x00002000,
        // Names the other parts use: no attribute, the attributes above under their names, then further attributes
        None = 0,
        Default = None,
        UndefinedValue = Undefined,
        NotMeasuredValue = NotMeasured,
        TooBigValue = Overflowed,
        OrderNumber = OrderNumberCell,
        SoftwareVersion = SoftwareVersionCell,
        FSetting = FNumberCell,
        HiddenSetting = 0x00004000,
        HiddenSettingInCalc = 0x00008000,
        Read_Only_Flag = 0x00010000,
        Enable = 0x00020000,
        Disable = 0x00040000,
        Forcible = 0x00080000,
        GI = 0x00100000,
        ST = 0x00200000,
        NotFound = 0x00400000,
        Outdated = 0x00800000,
        UndefinedMin = 0x01000000,
        UndefinedMax = 0x02000000,
        UndefinedStep = 0x04000000,
        DPMDevice = 0x08000000,
        P01Device = 0x10000000,
        P02Device = 0x20000000,
        RBSBDevice = 0x40000000,
        VisibleInAtlGarririo = 0x80000000,
        MaskSetting = 0x100000000,
        ContinuousLithographyEnabled = 0x200000000,
        Dpi = 0x400000000,
        Lens = 0x800000000,
        Recipe = 0x1000000000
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
        Complex,
        // Names the other parts use: the types above under their names, then further setting types
        None = Undefined,
        Float = AnalogueFloatingPoint,
        Integer = AnalogueInteger,
        DateTime = AnalogueDateTime,
        IPAddress = AnalogueIpAddress,
        IpAddress = AnalogueIpAddress,
        IP = AnalogueIpAddress,
        List = SelectionTable,
        BitMask = BinaryFlags,
        Bitmask = BinaryFlags,
        ProcedureTable = Procedure,
        ConfigTable = ConfigurationTable,
        Logical = Logic,
        DnpProcedureTable = DnpProcedure,
        Event = AnalogueEvent,
        Composed_Setting = Complex,
        // The types the settings exporters handle, under the names the drivers give them.
        Analogue = AnalogueFloatingPoint,
        PrimitiveAnalogue = AnalogueInteger,
        ConfigurableTable = ConfigurationTable,
        StructuredString = SelectionTable,
        StructuredEvent = TableEvent,
        Analog = 16,
        BinEnum = 18,
        BinMask,
        Bit,
        Boolean,
        Button,
        ByteArray,
        Bytes,
        CheckBox,
        ChoiceList,
        ComboBox,
        Date = 29,
        Decimal,
        Default,
        Document,
        Double,
        FloatNumber,
        Functions,
        HexEditBox,
        Int,
        IntNumber,
        IntScaler,
        Long,
        LogicList,
        MACAddress,
        Matrix,
        MultiLogic,
        MultiLogicDnp,
        MultiSelection,
        NoImportType,
        Number,
        Numeric,
        Password,
        ReadOnly = 52,
        ReadOnlyEditbox,
        SingleSelection,
        Time = 57,
        Vector,
        Virtual,
        eBitType,
        eDateTimeType,
        eIPAddressType,
        eIndexedType,
        eInvalidType,
        eListType,
        eNumberType,
        eTextType,
        String
    };
}
