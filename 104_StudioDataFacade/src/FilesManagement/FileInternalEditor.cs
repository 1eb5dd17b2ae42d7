using Studio.Data.Library;
using WinFormsUI.Docking;

namespace Studio.Data.Facade.FilesManagement
{
	/// <summary>
	/// Editor and comparator for internal file.
	/// </summary>
    public class FileInternalEditor<EditorType> : FileAbstractEditor where EditorType : IInternalEditor, new()
	{
        #region constructors ---------------------------------------------

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="name">The name of the editor.</param>
        public FileInternalEditor(string name)
            : base(name)
        {
        }
				
		#endregion

        #region Public methods -------------------------------------------------

        /// <summary>
        /// Merge <c>XMLFile</c> between <paramref name="srcFileProxy"/> and <paramref name="dstFileProxy"/>.
        /// </summary>
        /// <param name="srcFileProxy">Source file to merge</param>
        /// <param name="dstFileProxy">Destination file to wich merge source file.</param>
        /// <returns>
        /// True, if operation succeed. False, if operation failed.
        /// </returns>
        public override bool MergeFiles(IFileProxy srcFileProxy, IFileProxy dstFileProxy)
        {
            // All files of type EditorType 
            // not supported this method.

            return false;
        }

        /// <summary>
        /// Opens the file in file editor.
        /// </summary>
        /// <param name="fileProxy">The file proxy to use.</param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public override bool OpenFile(IFileProxy fileProxy)
        {
            // Without a dock panel this editor cannot open anything, so it always reports failure.
            return false;
        }

        /// <summary>
        /// Opens the file in file editor.
        /// </summary>
        /// <param name="panel">Dock panel for the file editor's form.</param>
        /// <param name="path">The path to use.</param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public override bool OpenFile(DockPanel panel, string path)
        {
            // The path is wrapped in a dummy proxy so that a file that may not exist can still
            // open in the editor view.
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
            // The view is shown before LoadData, so the editor is attached to the panel while it
            // loads.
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
            // The extension argument is ignored. Internal editors open the proxy path as it is.
            return OpenFile(panel, proxy);
        }

        /// <summary>
        /// Opens the file in file editor with generic parameter support.
        /// </summary>
        /// <param name="fileProxy"></param>
        /// <param name="panel">Dock panel with the editors form.</param>
        /// <param name="parameters"></param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public override bool OpenFileWithParm(DockPanel panel, IFileProxy fileProxy, object parameters)
        {
            EditorType editor = new EditorType();
            editor.FileProxy = fileProxy;
            // Parameters are set before Show and LoadData, so the editor can read them while
            // loading.
            editor.Parameters = parameters;
            editor.Show(panel);
            editor.LoadData(fileProxy);
            return true;
        }

        public override bool IsExternal
        {
            get { return false; }
        } 
        #endregion
    } //-- FileInternalEditor
} //-- Studio.Data.Facade.FilesManagement
