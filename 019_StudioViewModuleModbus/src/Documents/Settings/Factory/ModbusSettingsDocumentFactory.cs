/*
 * Builds the Modbus-specific parts of a settings document: a formatter, and a presenter wired to a
 * model, a clipboard and an editor.
 */
using Studio.View.Module.Document;
using Studio.View.Module.Documents.SettingsDocumentFormatters;
using Studio.View.Module.Documents.SettingsDocumentFactories;
using Studio.View.Module.Document.Editors;
using Studio.View.Module.Document.SettingsDocumentClipboards;
using Studio.View.Module.Modbus.Documents.Settings.View;
using Studio.View.Module.Modbus.Documents.Settings.Clipboard;
using Studio.View.Module.Modbus.Documents.Settings.Presenter;

namespace Studio.View.Module.Modbus.Documents.Settings.Factory
{
  /// <summary>
  /// Defines the <see cref="ModbusSettingsDocumentFactory"/> class.
  /// Used for creating of concrete types objects as implementation of <see cref="SettingsDocument"/> for concrete Settings type.
  /// </summary>
  public class ModbusSettingsDocumentFactory : SettingsDocumentFactory
  {
    public override SettingsDocumentPresenter CreatePresenter(SettingsDocument view)
    {
      // The model takes the formatter the view already holds, so the view's formatter is read at
      // this point.
      SettingsDocumentModel model = new ModbusSettingsDocumentModel(view.Formatter);
      SettingsDocumentClipboard clipboard = new ModbusSettingsDocumentClipboard();
      // The editor receives null if the view is not a ModbusSettingsDocument, because the cast
      // uses as.
      SettingsDocumentEditor editor = new ModbusSettingsDocumentEditor(view as ModbusSettingsDocument);
      return new ModbusSettingsDocumentPresenter(view, model, clipboard, editor);
    }

    /// <summary>
    /// Each call returns a new formatter instance.
    /// </summary>
    public override SettingsDocumentFormatter CreateSettingsDocumentFormatter()
    {
      return new ModbusSettingsDocumentFormatter();
    }
  }
}
