using System.ComponentModel;
using Studio.Data.Library;
using Studio.Data.Driver.File;
using Studio.View.Module.Document.Dialogs;

namespace Studio.View.Module.Modbus.Dialogs
{
    /// <summary>
    /// Conversion dialog; the presenter is created after the designer setup and fills the model
    /// list from the given file.
    /// </summary>
    public class DialogConvertSettingsFile : DialogConvertSettingsFileBase
    {
        #region Variables

        IContainer components = null;
        #endregion

        #region Constructors

        public DialogConvertSettingsFile(IFileProxy proxy)
            : base(proxy)
        {
            InitializeComponent();

            // The list is built at once so the dialog opens already showing the compatible models.
            Presenter = new DialogConvertSettingsFilePresenter(this);
            Presenter.BuildDatamodelsList(proxy);
        }

        #endregion

        #region Overriden protected functions

        protected override string FormatListItem(DataModelStruct dms)
        {
            // List items show only the model name, not the type.
            return string.Format("{0}", dms.model);
        }

        #endregion

        #region Component Designer

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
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
            this.SuspendLayout();
            // 
            // DialogConvertSettingsFile
            // 
            this.Name = "DialogConvertSettingsFile";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
