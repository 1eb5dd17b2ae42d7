using Studio.View.Module.Document;
using Studio.View.Module.Documents.SettingsDocumentFormatters;
using Studio.Data.Driver;

namespace Studio.View.Module.Modbus.Documents.Settings
{
  /// <summary>
  /// Defines the <see cref="ModbusSettingsDocumentModel"/> class.
  /// It is used for creating of finding of <see cref="ModbusSettingsDocumentItem"/>
  /// </summary>
  public class ModbusSettingsDocumentModel : SettingsDocumentModel
  {
    #region Constructors

    /// <summary>
    /// Initializes a new instance of the <see cref="ModbusSettingsDocumentModel"/> class.
    /// </summary>
    /// <param name="formatter">The formatter.</param>
    public ModbusSettingsDocumentModel(SettingsDocumentFormatter formatter) :
      base(formatter)
    {
    }

    #endregion

    #region Overridden

    /// <summary>
    /// Every setting row is built as a Modbus item that shares the model's cell address formatter,
    /// so all rows format addresses the same way.
    /// </summary>
    protected override SettingsDocumentItem CreateSettingItem(SettingsDocumentBaseItem parent, ISetting setting)
    {
      return new ModbusSettingsDocumentItem(parent, setting, this.mCellAddressFormatter);
    }

    #endregion
  }
}
