using Studio.Data.Driver.Courier;
using Studio.Data.Driver.File;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using Studio.View.Library;
using Studio.View.Module.Document.EventsDocument;
using System.IO;
using System.Windows.Forms;
using WinFormsUI.Docking;

namespace Studio.View.Module.Courier.Documents.Events
{
    /// <summary>
    /// Represents courier event document.
    /// </summary>
    public class CourierEventDocument : Studio.View.Module.Document.DocumentEvents, IInternalEditor
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Initializes a new instance of the <see cref="CourierEventDocument"/> class.
        /// </summary>
        public CourierEventDocument()
        {
            // The tree list model is created after the designer code and bound to the presenter.
            InitializeComponent();
            TreeListModel = new CourierEventTLVModel(Presenter);            
        }

        /// <summary>
        /// Shows the event file.
        /// </summary>
        /// <param name="file">The file.</param>
        /// <param name="description">The description.</param>
        public override void ShowData(Studio.Data.Driver.File.EventsFile file, string description)
        {
            SetDescription(description);

            if (this.TreeListModel != null)
                this.TreeListModel.Data = file;

            // Filter buttons are rebuilt after the data is assigned, so they reflect the file just
            // shown.
            this.InitializeFiltersButtons();
        }

        /// <summary>
        /// Sets the file proxy.
        /// </summary>
        /// <param name="proxy">The proxy.</param>
        protected override void OnSetFileProxy(IFileProxy proxy)
        {
            // The base runs first, then the event file wrapper is set from the proxy path.
            base.OnSetFileProxy(proxy);

            ACourierEventFile eventFile = new ACourierEventFile();
            eventFile.FilePath = Path.GetDirectoryName(proxy.Path);
            eventFile.FileName = Path.GetFileName(proxy.Path);

            Presenter.FileWrapper = eventFile;
        }

        #region Component Designer generated code

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                    components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Text = "CourierEventDocument";
        }

        #endregion Component Designer generated code

        #region IInternalEditor Members

        /// <summary>
        /// Explicit interface members pass straight through to the document's own proxy, show and
        /// load members.
        /// </summary>
        IFileProxy IInternalEditor.FileProxy
        {
            get
            {
                return this.FileProxy;
            }
            set
            {
                this.FileProxy = value;
            }
        }

        void IInternalEditor.Show(DockPanel panel)
        {
            base.Show(panel);
        }

        void IInternalEditor.LoadData(IFileProxy proxy)
        {
            base.LoadData(proxy);
        }

        #endregion IInternalEditor Members
    }

    /// <summary>
    /// The courier event item.
    /// </summary>
    class CourierEventItem : BaseItem
    {
        /// <summary>
        /// The internal data.
        /// </summary>
        private ACourierEvent mData;

        /// <summary>
        /// Gets the internal data.
        /// </summary>
        /// <value>The data.</value>
        public ACourierEvent Data
        {
            get
            {
                return this.mData;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CourierEventItem"/> class.
        /// </summary>
        /// <param name="evt">The evt.</param>
        public CourierEventItem(ACourierEvent evt)
        {
            this.mData = evt;
        }

        /// <summary>
        /// Gets the parameter.
        /// </summary>
        /// <returns>The parameter.</returns>
        protected override string GetParameter()
        {
            // The time stamp is used as the item's parameter column, and the header text as its
            // value.
            return this.mData.TimeStamp;
        }

        /// <summary>
        /// Gets the value from Data.HeaderText.
        /// </summary>
        /// <returns>The value.</returns>
        protected override string GetValue()
        {
            return this.mData.HeaderText;
        }
    }
}
