using Studio.Data.Library;
using WinFormsUI.Docking;

namespace Studio.Data.Facade.FilesManagement
{
	/// <summary>
	/// Part of family of files editors.
	/// </summary>
	public abstract class FileAbstractEditor : IFileEditor
	{
		#region constructors ---------------------------------------------

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="name">The name of the editor.</param>
		protected FileAbstractEditor( string name)
		{
			// The name is also the key in FileEditorsCollection, so it must be unique per
			// collection. Changing it after the editor is added does not re-key the entry.
			mName = name;
        }
					
		#endregion

        #region IInternalEditor Members ----------------------------------------

        /// <summary>
        /// Name.
        /// </summary>
        public string Name 
		{
            get { return mName; }
            set { mName = value;  }
		}

        /// <summary>
        /// determines whether the editor is internal or external to the studio.
        /// </summary>
        public abstract bool IsExternal { get; }
     
        /// <summary>
        /// Merge <c>XMLFile</c> between <paramref name="srcFileProxy"/> and <paramref name="dstFileProxy"/>.
        /// </summary>
        /// <param name="srcFileProxy">Source file to merge</param>
        /// <param name="dstFileProxy">Destination file to wich merge source file.</param>
        /// <returns>
        /// True, if operation succeed. False, if operation failed.
        /// </returns>
        public abstract bool MergeFiles(IFileProxy srcFileProxy, IFileProxy dstFileProxy);

        /// <summary>
        /// Opens the file in file editor.
        /// </summary>
        /// <param name="fileProxy">The file proxy to use.</param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public abstract bool OpenFile(IFileProxy fileProxy);


        /// <summary>
        /// Opens the file in file editor with language support.
        /// </summary>
        /// <param name="panel">Dock panel with the editors form.</param>
        /// <param name="fileProxy">The file proxy to use.</param>
        /// <param name="language"></param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public virtual bool OpenFileInLanguage(DockPanel panel, IFileProxy fileProxy, string language) { return OpenFile(panel,fileProxy); }

        /// <summary>
        /// Opens the file in file editor with datamodel support.
        /// </summary>
        /// <param name="panel">Dock panel with the editors form.</param>
        /// <param name="fileProxy">The file proxy to use.</param>
        /// <param name="dataModel"></param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public virtual bool OpenFileWithDataModel(DockPanel panel, IFileProxy fileProxy, string dataModel) { return OpenFile(panel, fileProxy); }

        /// <summary>
        /// Opens the file in file editor with generic parameter support.
        /// </summary>
        /// <param name="panel">Dock panel with the editors form.</param>
        /// <param name="fileProxy">The file proxy to use.</param>
        /// <param name="parameters"></param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public virtual bool OpenFileWithParm(DockPanel panel, IFileProxy fileProxy, object parameters) { return OpenFile(panel, fileProxy); }

        /// <summary>
        /// Opens the file in file editor.
        /// </summary>
        /// <param name="panel">Dock panel with the editors form.</param>
        /// <param name="path">The path to use.</param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public abstract bool OpenFile(DockPanel panel, string path);

        /// <summary>
        /// Opens the file in file editor.
        /// </summary>
        /// <param name="panel">Dock panel for the file editor's form.</param>
        /// <param name="fileProxy">The file proxy to use.</param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public abstract bool OpenFile(DockPanel panel, IFileProxy fileProxy);

        /// <summary>
        /// Opens the file in file editor using a specific file extension.
        /// </summary>
        /// <param name="panel">Dock panel for the file editor's form.</param>
        /// <param name="fileProxy">The file proxy to use.</param>
        /// <param name="extensions">The extensions string to use.</param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public abstract bool OpenFile(DockPanel panel, IFileProxy fileProxy, string extensions);

        /// <summary>
        /// Indicate whether or not closed the current file editor before opening a new one.
        /// </summary>
        public bool SingleInstanceAllowed
        {
            get { return mSingleInstanceAllowed; }
            // Only code in this assembly can change this value. FileExternalEditor passes it to
            // StartProcess, where it refuses to launch while a process of the same name is
            // running.
            internal set { mSingleInstanceAllowed = value; }
        }
				
		#endregion

        #region private attributes ---------------------------------------------
		private string mName;
        protected bool mSingleInstanceAllowed;
		#endregion

    } //-- FileAbstractEditor
} //-- Studio.Data.Facade.FilesManagement
