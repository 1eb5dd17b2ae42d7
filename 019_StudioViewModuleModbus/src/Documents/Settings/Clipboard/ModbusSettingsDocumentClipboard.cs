/*
 * Modbus clipboard for settings documents. Its constructor adds nothing, so all clipboard behavior
 * comes from SettingsDocumentClipboard; ModbusSettingsDocumentFactory creates one for each
 * presenter it builds.
 */
using Studio.Data.Driver;
using Studio.Data.Facade;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Module.Document;
using Studio.View.Module.Document.Editors;
using Studio.View.Module.Document.SettingsDocumentClipboards;
using Studio.View.Module.Documents.SettingsDocumentFormatters;
using Studio.View.Module.Document.SettingsDocumentWorkers.Validators;

namespace Studio.View.Module.Modbus.Documents.Settings.Clipboard
{
  /// <summary>
  /// Defines clipboard data operations for Modbus.
  /// </summary>
  public class ModbusSettingsDocumentClipboard : SettingsDocumentClipboard
  {
    public ModbusSettingsDocumentClipboard()
    {


    }

  }
}
