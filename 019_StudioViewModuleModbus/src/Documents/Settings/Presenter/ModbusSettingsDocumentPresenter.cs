/*
 * Modbus presenter for settings documents. PrepareSettingsFileWrapper installs an AModbusFile for
 * the proxy's path and language when the protocol has a supported driver. LoadToView reads the
 * current wrapper into the view through a validating background worker.
 */
using System.Windows.Forms;
using Studio.Data.Driver;
using Studio.Data.Facade;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Module.Document;
using Studio.View.Module.Document.Editors;
using Studio.View.Module.Document.SettingsDocumentClipboards;
using Studio.View.Module.Documents.SettingsDocumentFormatters;
using Studio.View.Module.Document.SettingsDocumentWorkers.Validators;
using Studio.Data.Driver.File.Modbus;
using Studio.Logger;
using System.IO;
using Studio.Data.Driver.File;

namespace Studio.View.Module.Modbus.Documents.Settings.Presenter
{
  /// <summary>
  /// Represents implementation of <see cref="SettingsDocumentPresenter"/> for Modbus.
  /// </summary>
  public class ModbusSettingsDocumentPresenter : SettingsDocumentPresenter
  {
    #region Constructors

    /// <summary>
    /// Initializes a new instance of the <see cref="ModbusSettingsDocumentPresenter"/> class.
    /// </summary>
    /// <param name="view">The view.</param>
    /// <param name="settingsDocumentModel">The settings document model.</param>
    /// <param name="settingsDocumentClipboard">The settings document clipboard.</param>
    /// <param name="settingsDocumentEditor">The settings document view.</param>
    public ModbusSettingsDocumentPresenter(ISettingsDocumentView view, SettingsDocumentModel settingsDocumentModel,
      SettingsDocumentClipboard settingsDocumentClipboard, SettingsDocumentEditor settingsDocumentEditor) :
      base(view, settingsDocumentModel, settingsDocumentClipboard, settingsDocumentEditor)
    {
    }

    #endregion

    #region Overrides

    protected override void LoadToView(MarkAsNonModified markAsNonModified)
    {
      // The validator is built from the current wrapper, proxy and data facade, then handed to the
      // worker that reads FileWrapper into the view.
      SettingsFileValidator validator = new SettingsFileValidator(
        this.FileWrapper,
        this.FileProxy,
        this.DataFacade);

      SettingsDocumentFileWorkerWithMessages worker =
        new SettingsDocumentReadFromFileWorker(
          this.FileWrapper,
          this.ViewInstance as SettingsDocument,
          validator,
          markAsNonModified);

      // The worker runs in the background, but the loop below pumps Windows messages until it
      // finishes. The method therefore returns only after loading, while the UI keeps repainting,
      // and other UI events can run during the wait.
      worker.RunWorkerAsync();

      while (worker.IsBusy)
        Application.DoEvents();
    }

    protected override void PrepareSettingsFileWrapper(IFileProxy fileProxy, string dataModel, string language)
    {
      // The proxy must implement IProtocolType or the cast throws. An unsupported protocol, or one
      // without a driver manager, returns early and leaves FileWrapper unchanged.
      int protocolType = ((IProtocolType)fileProxy).ProtocolType;
      if (!this.DataFacade.IsDriverSupported((ProtocolTypeEnum)protocolType) || this.DataFacade.Drivers.GetManager(protocolType) == null)
      {
        return;
      }

      DataDevice parentDevice = fileProxy.Data.GetFirstParentByType<DataDevice>();

      if (parentDevice != null)
      {
        // Without a parent device, IsTemplate keeps its previous value.
        this.IsTemplate = parentDevice.IsTemplate;
      }

      AModbusFile settingsFile = new AModbusFile();

      settingsFile.FilePath = Path.GetDirectoryName(fileProxy.Path);
      settingsFile.FileName = Path.GetFileName(fileProxy.Path);
      settingsFile.Language = language;

      // The new wrapper replaces any previous one, so a later LoadToView reads this file.
      this.FileWrapper = settingsFile;
    }

    #endregion
  }
}
