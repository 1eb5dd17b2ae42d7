/*
 * Loads courier settings documents into the view and builds the courier file wrapper that the read
 * goes through. PrepareSettingsFileWrapper assigns FileWrapper an ACourierFile built from the
 * proxy path, the given language and data model, and the nearest parent DataDevice. LoadToView
 * hands FileWrapper to a reader worker and waits for it, keeping the window responsive.
 */
using System.IO;
using System.Windows.Forms;
using Studio.Data.Driver.Courier;
using Studio.Data.Driver.File;
using Studio.Data.Facade;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Module.Document;
using Studio.View.Module.Document.Editors;
using Studio.View.Module.Document.SettingsDocumentClipboards;
using Studio.View.Module.Document.SettingsDocumentWorkers.Validators;

namespace Studio.View.Module.Courier.Documents.Settings.Presenter
{
    public class CourierSettingsDocumentPresenter : SettingsDocumentPresenter
    {
        #region Public Constructors

        public CourierSettingsDocumentPresenter(
            ISettingsDocumentView view,
            SettingsDocumentModel documentSettingsModel,
            SettingsDocumentClipboard settingsDocumentClipboard,
            SettingsDocumentEditor settingsDocumentEditor)
            : base(
                  view,
                  documentSettingsModel,
                  settingsDocumentClipboard,
                  settingsDocumentEditor)
        {
        }

        #endregion

        protected override void LoadToView(MarkAsNonModified markAsNonModified)
        {
            // The validator and the reader both receive the FileWrapper that
            // PrepareSettingsFileWrapper last assigned.
            var validator = new SettingsFileValidator(FileWrapper, FileProxy, DataFacade);
            var bw = new CourierSettingsDocumentReadFromFile(FileWrapper, ViewInstance, validator, markAsNonModified);
            bw.RunWorkerAsync();
            // Pumping the message loop while the worker is busy keeps the window responsive, and
            // the method still returns only after the read has finished.
            while (bw.IsBusy)
            {
                Application.DoEvents();
            }
        }

        protected override void PrepareSettingsFileWrapper(IFileProxy fileProxy, string dataModel, string language)
        {
            var protocolTypeEnum = (ProtocolTypeEnum)fileProxy.ProtocolType;
            // FileWrapper is replaced only when the protocol is supported and has a driver
            // manager; otherwise the earlier wrapper stays.
            if (DataFacade.IsDriverSupported(protocolTypeEnum) && DataFacade.Drivers.GetManager((int)protocolTypeEnum) != null)
            {
                var acf = new ACourierFile();
                acf.FilePath = Path.GetDirectoryName(fileProxy.Path);
                acf.FileName = Path.GetFileName(fileProxy.Path);

                DataDevice parentDevice = fileProxy.TypedData.GetFirstParentByType<DataDevice>();

                // An explicit language wins; a null or empty one falls back to a non-empty device
                // language, e.g. language null and device "X" gives "X".
                if (string.IsNullOrEmpty(language) && parentDevice != null && !string.IsNullOrEmpty(parentDevice.Language))
                {
                    acf.Language = parentDevice.Language;
                }
                else
                {
                    acf.Language = language;
                }

                // The parent device's data model takes precedence over the argument, and
                // IsTemplate changes only when a parent exists.
                if (parentDevice != null)
                {
                    acf.DataModel = parentDevice.DataModel;
                    IsTemplate = parentDevice.IsTemplate;
                }
                else if (dataModel != null)
                {
                    acf.DataModel = dataModel;
                }
                else
                {
                    // Neither source gives a model, so an empty string is stored rather than null.
                    acf.DataModel = string.Empty;
                }

                FileWrapper = acf;
            }
        }
    }
}
