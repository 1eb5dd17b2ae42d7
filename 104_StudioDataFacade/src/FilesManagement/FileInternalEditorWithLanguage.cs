using Studio.Data.Library;
using WinFormsUI.Docking;

namespace Studio.Data.Facade.FilesManagement
{
	/// <summary>
	/// File editor with new functionality (language, datamodel and merge).
	/// </summary>
    public class FileInternalEditorWithLanguage<EditorType> : FileAbstractEditor where EditorType : IInternalEditorWithLanguage, new()
	{
        #region constructors ---------------------------------------------

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="name">The name of the editor.</param>
        public FileInternalEditorWithLanguage(string name)
            : base(name)
        {
        }
				
		#endregion

        #region Public methods -------------------------------------------------

        /// <summary>
        /// The destination proxy is bound to a new, unshown editor, and the source is merged into
        /// it. The result comes from the editor's own MergeFile.
        /// </summary>
        public override bool MergeFiles(IFileProxy srcFileProxy, IFileProxy dstFileProxy)
        {
            EditorType editor = new EditorType();
            editor.FileProxy = dstFileProxy;
            return editor.MergeFile(srcFileProxy);
        }

        /// <summary>
        /// Opens the file in file editor.
        /// </summary>
        /// <param name="proxy">The file proxy to use.</param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public override bool OpenFile(IFileProxy proxy)
        {
            EditorType editor = new EditorType();
            editor.FileProxy = proxy;
            // The data is loaded without showing any view. This suits headless processing, unlike
            // the panel overloads.
            editor.LoadData(proxy);
            return true;
        }

        /// <summary>
        /// Opens the file in file editor.
        /// </summary>
        /// <param name="panel">Dock panel for the file editor's form.</param>
        /// <param name="path">The path to use.</param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public override bool OpenFile(DockPanel panel, string path)
        {
            DummyFileProxy proxy = new DummyFileProxy(path);
            return OpenFile(panel, proxy);
        }

        /// <summary>
        /// Opens the file in file editor.
        /// </summary>
        /// <param name="panel">Dock panel for the file editor's form.</param>
        /// <param name="proxy">The file proxy to use.</param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public override bool OpenFile(DockPanel panel, IFileProxy proxy)
        {
            EditorType editor = new EditorType();
            editor.FileProxy = proxy;
            editor.Show(panel);
            editor.LoadData(proxy);
            return true;
        }

        /// <summary>
        /// Opens the file in file editor using a specific file extension.
        /// </summary>
        /// <param name="panel">Dock panel for the file editor's form.</param>
        /// <param name="proxy">The file proxy to use.</param>
        /// <param name="extensions">The extensions string to use.</param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public override bool OpenFile(DockPanel panel, IFileProxy proxy, string extensions)
        {
            // The extension argument is ignored here as well.
            return OpenFile(panel, proxy);
        }

        /// <summary>
        /// Opens the file in file editor with generic parameter support.
        /// </summary>
        /// <param name="panel">Dock panel for the file editor's form.</param>
        /// <param name="fileProxy">The file proxy to use.</param>
        /// <param name="parameters">Parameter object needed by the editor.</param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public override bool OpenFileWithParm(DockPanel panel, IFileProxy fileProxy, object parameters)
        {
            EditorType editor = new EditorType();
            editor.FileProxy = fileProxy;
            editor.Parameters = parameters;
            editor.Show(panel);
            editor.LoadData(fileProxy);
            return true;
        }

        /// <summary>
        /// Opens the file in file editor with language support.
        /// </summary>
        /// <param name="panel">Dock panel for the file editor's form.</param>
        /// <param name="proxy">The file proxy to use.</param>
        /// <param name="language">Language string to be used for loading file.</param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public override bool OpenFileInLanguage(DockPanel panel, IFileProxy proxy, string language)
        {
            var editor = new EditorType();
            // Language is set before FileProxy, Show and LoadData, so it is in effect when
            // loading.
            editor.Language = language;
            editor.FileProxy = proxy;
            editor.Show(panel);
            editor.LoadData(proxy);
            return true;
        }

        /// <summary>
        /// Opens the file in file editor with datamodel support.
        /// </summary>
        /// <param name="panel">Dock panel for the file editor's form.</param>
        /// <param name="proxy">The file proxy to use.</param>
        /// <param name="dataModel">The datamodel string to be passed.</param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public override bool OpenFileWithDataModel(DockPanel panel, IFileProxy proxy, string dataModel)
        {
            EditorType editor = new EditorType();
            // The data model is set before loading, for the same reason as the language in
            // OpenFileInLanguage.
            editor.DataModel = dataModel;
            editor.FileProxy = proxy;
            editor.Show(panel);
            editor.LoadData(proxy);
            return true;
        }
        
        public override bool IsExternal
        {
            get { return false; }
        } 
        #endregion
    } //-- FileInternalEditorWithLanguage
} //-- Studio.Data.Facade.FilesManagement
