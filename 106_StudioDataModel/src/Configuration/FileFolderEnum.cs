namespace Studio.Data.Model.Configuration
{
    /// <summary>
    /// Типы служебных папок
    /// </summary>
    public enum FileFolderEnum
    {
        /// <summary>
        /// Уставки 
        /// </summary>
        Settings = 1,
        /// <summary>
        /// Файлы осциллограмм
        /// </summary>
        DR = 2,
        /// <summary>
        /// Файлы событий
        /// </summary>
        Events = 3,
        /// <summary>
        /// Файлы ПСЛ
        /// </summary>
        PSL = 4,
        /// <summary>
        /// Файлы меню
        /// </summary>
        Menu = 5,
        /// <summary>
        /// Конфигурация DNP
        /// </summary>
        DNP = 6,
        /// <summary>
        /// Конфигурация BTC
        /// </summary>
        BTC = 7,
        /// <summary>
        /// Файл журнала
        /// </summary>
        Log = 8,
        /// <summary>
        /// Файлы МЭК-61850
        /// </summary>
        IEC61850 = 9,
        /// <summary>
        /// Считанные данные
        /// </summary>
        Readout = 10,
        /// <summary>
        /// Бинарный ПСЛ
        /// </summary>
        BinaryPsl=11,
          /// <summary>
          /// Бинарный МСЛ
          /// </summary>   
        BinaryMcl = 12,
          /// <summary>
          /// Бинарный CID
          /// </summary>
        BinaryCid = 13,
          /// <summary>
          /// Файлы МЭК-61850 Ed2
          /// </summary>
        IEC61850Ed2 = 14,
          /// <summary>
          /// Файлы
          /// </summary>
        Files = 15,
          /// <summary>
          /// Файлы записей осциллографа
          /// </summary>
        DisturbanceRecords = 16,
        /// <summary>
        /// Внутренний формат записей осциллографа
        /// </summary>
        InnerDisturbanceRecords = 17,
          /// <summary>
          /// Ежедневные журналы
          /// </summary>   
        DailyLogs = 18,
          /// <summary>
          /// Обмен данными
          /// </summary>   
        DataExchange = 19,
        /// <summary>
        /// Папка станции
        /// </summary>
        Station = 20,
        /// <summary>
        /// Папка с пользовательскими данными
        /// </summary>
        UserDataFolder = 21,
        /// <summary>
        /// Папка мнемосхемы
        /// </summary>
        Mimic = 22,
        /// <summary>
        /// Папка логики
        /// </summary>
        Logic = 23,
        // Names the other parts use: the folders above under their names, then further folder types
        Unknown = 0,
        Setting = Settings,
        ReadOut = Readout,
        DNP3 = DNP,
        CourierDNP = DNP,
        CourierDnp = DNP,
        MenuText = Menu,
        Disturbances = DR,
        DisturbanceRecord = DR,
        LogFiles = Log,
        EventLogs = Events,
        UserDataFiles = UserDataFolder,
        IEC61850ED1 = IEC61850,
        IEC61850ED2 = IEC61850Ed2,
        S30DailyLogFolder = DailyLogs,
        S30DataExchangeFolder = DataExchange,
        S30DisturbanceRecordFolder = DisturbanceRecords,
        S30InnerDisturbanceRecordFolder = InnerDisturbanceRecords,
        S30FilesBranch = Files,
        Iec61850Mcl = BinaryMcl,
        Iec61850Cid = BinaryCid,
        CourierSet = Settings,
        CourierPsl = PSL,
        CourierEvt = Events,
        CourierMte = Menu,
        BinaryPslCourier = BinaryPsl,
        BinaryMclCourier = BinaryMcl,
        BinaryCidCourier = BinaryCid,
        ReadoutCourier = Readout,
        // The IEC 103 settings editor and the settings comparison ask the drivers for a settings
        // file wrapper under these names.
        HD_IDX_Concrete = Settings,
        Output = Settings,
        AnalogConfig = 24,
        Analysis,
        BTW,
        Cid,
        CommonConfig,
        CommunicationMatrix,
        ComtradeFiles,
        CourierCfg = DR,
        DATA_MODEL = 32,
        DataModel,
        DataSettings,
        DeviceGeneratedSettings,
        DeviceOut,
        Dnp3Custom,
        Documentation,
        ED2_CID,
        EcfInterface,
        Eod,
        EventTemplates,
        FastDisturbances,
        FaultRecords,
        Firmware,
        General,
        ICDSCDTemplate = 48,
        ICDTemplate,
        IEC61850Extended,
        Icd,
        Iec103_61850,
        Iec61850Disturbances,
        Inventory,
        LogicConfig,
        Logical,
        Mcl,
        MenuTemplates,
        MergingUnitDigitalFolder,
        MergingUnitPrimaryBankSCLFolder,
        ModbusMaps,
        Oscillography,
        Report = 64,
        RootFileSystem,
        S30InnerFileRecord,
        Scd,
        Scripts,
        SeparateUnitPrimarySCLFolder,
        SeparateUnitSecondarySCLFolder,
        SldConfiguration,
        Structure,
        StudioGeneratedBtc,
        SystemSettings,
        XML_MCL
    }
}
