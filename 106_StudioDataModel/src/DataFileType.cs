using System;

namespace Studio.Data.Model
{
  /// <summary>
  /// Enum represents the different types which can be stored in the <code>Document</code> class.
  /// </summary>
  public enum DataFileType
  {
    /// <summary>
    /// Undefined file.
    /// </summary>
    NotSet = 0,

    /// <summary>
    /// Settingfile
    /// </summary>
    SettingFile = 1,

    /// <summary>
    /// BTC-File
    /// </summary>
    BtcFile = 2,

    /// <summary>
    /// BBT-File
    /// </summary>
    BbtFile = 3,

    /// <summary>
    /// SZT-File
    /// </summary>
    SztFile = 4,

    /// <summary>
    /// BCS-File
    /// </summary>
    BcsFile = 5,

    /// <summary>
    /// MKT-File
    /// </summary>
    MktFile = 6,

    /// <summary>
    /// BMF-File
    /// </summary>
    BmfFile = 7,

    /// <summary>
    /// HEX-File
    /// </summary>
    HexFile = 8,

    /// <summary>
    /// XML-file besides settings and bootdata
    /// </summary>
    XmlFile = 9,

    /// <summary>
    /// DataModel files.
    /// </summary>
    DataModelFile = 10,

    /// <summary>
    /// Any other file type.
    /// </summary>
    Other = 11,

    /// <summary>
    /// Log-File
    /// </summary>
    LogFile = 12,
    // Names the other parts use: the types above under their names, then further file types
    None = NotSet,
    SettingsFile = SettingFile,
    DataModel = DataModelFile,
    Datamodel = DataModelFile,
    Iec103DataModel = DataModelFile,
    Hex = HexFile,
    Log = LogFile,
    AuditLog = 13,
    AutomationLogic,
    Bt,
    Calvitec,
    Cev,
    Cid,
    Dat,
    Disturbance,
    EventRecord,
    FromDevice,
    HWAssignment,
    Hmi,
    IEC103_BINARY_DATA,
    IEC103_Iec61850,
    IEC103_LOCAL,
    IEC103_S30_INNER_DISTURBANCE_RECORD_XML,
    IED,
    IFDE_XML,
    IFDL_XML,
    IID_File_A,
    Iec61850,
    LogicConfiguration,
    Mcl,
    MimicConfiguration,
    PresetsConfiguration,
    SldFile,
    SourceDataModel,
    SystemRelay,
    Test,
    PACiS6Archive
  }
}
