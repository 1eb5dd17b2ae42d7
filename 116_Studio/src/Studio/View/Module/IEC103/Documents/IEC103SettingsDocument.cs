using System.ComponentModel;
using System.Windows.Forms;
using Studio.Data.Driver;
using Studio.Data.Driver.File.Iec103;
using Studio.Data.Library;
using Studio.View.Module.Document;
using Studio.View.Module.Document.SettingsDocumentFactories;
using Studio.View.Module.IEC103.Documents.Settings.Presenter;
using Studio.View.Module.IEC103.Documents.Settings.View;

namespace Studio.View.Module.IEC103.Documents
{
    /// <summary>
    /// The IEC 103 settings editor: the settings document built from the IEC 103 factory, whose PSL
    /// data, logic groups and reference-language names come from the open IEC 103 file.
    /// </summary>
    public class IEC103SettingsDocument : SettingsDocument,
        Studio.Data.Facade.FilesManagement.IInternalEditorWithLanguage,
        Studio.Data.Facade.FilesManagement.IInternalEditor
    {
        private IContainer mComponents;

        public IEC103SettingsDocument()
            : base(new IEC103SettingsDocumentFactory())
        {
            InitializeComponent();
            Timer.SaveCurrentTime(SettingsDocumentTimer.EventType.InheritedConstructorFinished);
        }

        private AIec103FileByDotNet Iec103File
        {
            get { return Presenter.FileWrapper as AIec103FileByDotNet; }
        }

        public override bool BelongsToLogicGroup(int column, int row)
        {
            AIec103FileByDotNet file = Iec103File;
            return file != null && file.BelongsToLogicGroup(column, row);
        }

        public override byte[] LoadPSL()
        {
            AIec103FileByDotNet file = Iec103File;
            return file != null ? file.LoadPSL() : null;
        }

        public override bool SavePSL(byte[] arr)
        {
            AIec103FileByDotNet file = Iec103File;
            return file != null && file.SavePSL(arr);
        }

        public string GetGroupNameInReferenceLanguage(int column, int row)
        {
            AIec103FileByDotNet file = Iec103File;
            return file != null ? file.GetGroupNameInReferenceLanguage(column, row) : string.Empty;
        }

        public string GetSettingNameInReferenceLanguage(int column, int row)
        {
            AIec103FileByDotNet file = Iec103File;
            return file != null ? file.GetSettingNameInReferenceLanguage(column, row) : string.Empty;
        }

        /// <summary>
        /// The setting whose record number is the given id, or null.
        /// </summary>
        public ISetting GetSettingById(int id)
        {
            IEC103SettingsDocumentPresenter presenter = Presenter as IEC103SettingsDocumentPresenter;
            return presenter != null ? presenter.GetSettingFromModel(id) : null;
        }

        /// <summary>
        /// Runs on a worker while the driver opens its own (unmanaged) modal editor for a setting on
        /// the UI thread; it has the view redrawn from the file once the UI thread runs again.
        /// </summary>
        public void ShowUnmanagedModalWindow(object sender, DoWorkEventArgs e)
        {
            if (IsHandleCreated)
            {
                BeginInvoke(new MethodInvoker(UpdateView));
            }
        }

        /// <summary>
        /// Once the file is loaded, the context menu is told the file's device, whose file-transfer
        /// mode disables extract and send.
        /// </summary>
        public override void LoadData(IFileProxy proxy)
        {
            base.LoadData(proxy);
            ListTreeViewContextMenu.RunTask(new IEC103SettingsDocumentContextParams(
                IEC103SettingsDocumentContextParams.IEC103ContextCommand.iccSetDevice,
                proxy.Data != null ? proxy.Data.GetFirstParentByType<Studio.Data.Model.Configuration.DataDevice>() : null));
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (mComponents != null))
            {
                mComponents.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.mComponents = new System.ComponentModel.Container();
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Text = "IEC103SettingsDocument";
        }
    }
}
