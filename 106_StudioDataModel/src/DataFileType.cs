using Framework.Common;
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
    LogFile = 12
  }
}
