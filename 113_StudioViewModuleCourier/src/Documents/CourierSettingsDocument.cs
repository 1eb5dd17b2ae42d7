/*
 * Gives Courier devices a settings document built on the shared settings document, handing a
 * Courier-specific factory to the base constructor and recording a timer mark once its own setup
 * ends. After the base class loads a file, LoadData sends a task to the tree view's context menu
 * to build its group-copy sub-menu from the presenter's model. The explicit interface members pass
 * the file-management editor contract through to the inherited Language, DataModel, FileProxy and
 * Show members.
 */
using Studio.View.Module.Courier.Documents.Settings.View.Controls;
using Studio.View.Module.Document;
using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using Studio.Data.Library;
using Studio.View.Module.Courier.Documents.Settings.Factory;
using Studio.View.Module.Documents.SettingsDocumentFactories;

namespace Studio.View.Module.Courier.Documents
{
    /// <summary>
    /// Document which presenting all settings of Courier IED
    /// </summary>
    public class CourierSettingsDocument : SettingsDocument,
        Studio.Data.Facade.FilesManagement.IInternalEditorWithLanguage,
        Studio.Data.Facade.FilesManagement.IInternalEditor
    {
        #region Component Designer generated code

        private IContainer mComponents;

        #endregion

        #region Constructors and Destructor

        public CourierSettingsDocument()
            : base(new CourierSettingsDocumentFactory())
        {
            InitializeComponent();
            // The mark is taken after InitializeComponent, so the recorded time includes the
            // designer setup of this derived class.
            Timer.SaveCurrentTime(SettingsDocumentTimer.EventType.InheritedConstructorFinished);
        }
        #endregion

        #region Internal Properties
        protected override void OnSetFileProxy(IFileProxy proxy)
        {
            try
            {
            }
            finally
            {
                // The base call sits in a finally block, so it still runs if anything placed in
                // the try block throws.
                base.OnSetFileProxy(proxy);
            }
        }
        #endregion

        #region ------ Public methods ---------------------------------------------------------
        public override void LoadData(IFileProxy proxy)
        {
            base.LoadData(proxy);
            // The model goes in as the first element of the list, which is where the context
            // menu's RunTask reads it. The menu builds the sub-menu only while its copy item is
            // still null, so later loads on the same menu keep the first group count.
            ListTreeViewContextMenu.RunTask(
                    new CourierSettingsDocumentContextParams(
                        CourierSettingsDocumentContextParams.CourierContextCommand.cccPrepareGroupsSubMenu,
                        new ArrayList(new Object[] { Presenter.SettingsDocumentModel })));
        }

        #endregion

        #region Component Designer generated code
        /// <summary>
        /// The designer container is disposed only on the explicit disposal path; when disposing is
        /// false, only the base cleanup runs.
        /// </summary>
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
            this.Text = "CourierSettingsDocument";
        }
        #endregion

        /// <summary>
        /// Each explicit interface member forwards to the class's own member of the same name, so
        /// callers holding only the interface read and write the same state.
        /// </summary>
        string Studio.Data.Facade.FilesManagement.IInternalEditorWithLanguage.Language
        {
            get
            {
                return Language;
            }
            set
            {
                Language = value;
            }
        }
        string Studio.Data.Facade.FilesManagement.IInternalEditorWithLanguage.DataModel
        {
            get
            {
                return this.DataModel;
            }
            set
            {
                this.DataModel = value;
            }
        }

        Studio.Data.Library.IFileProxy Studio.Data.Facade.FilesManagement.IInternalEditor.FileProxy
        {
            get
            {
                return FileProxy;
            }
            set
            {
                FileProxy = value;
            }
        }
        void Studio.Data.Facade.FilesManagement.IInternalEditor.Show(WinFormsUI.Docking.DockPanel panel)
        {
            Show(panel);
        }
    }
}
