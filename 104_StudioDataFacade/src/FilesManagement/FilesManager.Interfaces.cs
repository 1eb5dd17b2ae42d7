using System;
using System.Collections.Generic;

using Studio.Data.Driver.File;
using Studio.Data.Model.Configuration;
using WinFormsUI.Docking;
using Studio.Data.Library;

namespace Studio.Data.Facade.FilesManagement
{
    #region Interfaces

    /// <summary>
    /// Interface for managing the opened files of the studio.
    /// </summary>
    public interface IFilesManager
    {
        /// <summary>
        /// Saved is raised after the manager file has been written. Save(false) can skip raising
        /// it.
        /// </summary>
        event EventHandler Initialized;
        event EventHandler Saved;

        /// <summary>
        /// Retrieves the object containing the file types.
        /// </summary>
        FileTypesCollection     Types { get; }
        /// <summary>
        /// Retrieves the object containing the file editors.
        /// </summary>
        FileEditorsCollection   Editors { get; }
        /// <summary>
        /// Retrieves the object containing the opened files.
        /// </summary>
        FilesDictionary         OpenFiles { get; }
        /// <summary>
        /// Retrieves the object containing the file comparators.
        /// </summary>
        FileComparatorsCollection Comparators { get; }
        /// <summary>
        /// Gets a value indicating wether the manager is initialized or not.
        /// </summary>
        bool IsInitialized { get; }

        /// <summary>
		/// Renames existing related files of an existing file.
		/// </summary>
		/// <param name="baseFileOldFullPath">Existing file full path (without extension at the end).</param>
		/// <param name="baseFileNewFullPath">New file full path (without extension at the end).</param>
		/// <param name="protocolType">Protocol type of file.</param>
		void	RenameRelatedFiles(string baseFileOldFullPath, string baseFileNewFullPath, int protocolType);

		/// <summary>
		/// Copies existing related files of an existing file.
		/// </summary>
		/// <param name="srcFullPath">Existing file full path (with extension at the end).</param>
		/// <param name="destFullPath">New file full path (with extension at the end).</param>
		/// <param name="protocolType">Protocol type of file.</param>
		void	CopyRelatedFiles(string srcFullPath, string destFullPath, int protocolType);

        /// <summary>
        /// Copies existing related files of an existing file.
        /// </summary>
        /// <param name="srcFullPath">Existing file full path (with extension at the end).</param>
        /// <param name="destFullPath">New file full path (with extension at the end).</param>
        /// <param name="protocolType">Protocol type of file.</param>
        /// <param name="overwrite">Indicates if existing related files should be overwritten</param>
        /// <param name="showMsg">Indicates if a message should be displayed dupring copy operation.</param>
        void CopyRelatedFiles(string srcFullPath, string destFullPath, int protocolType, bool overwrite, bool showMsg);

		/// <summary>
		/// Copies existing related log files of an existing file.
		/// </summary>
		/// <param name="srcFolder">Source folder.</param>
		/// <param name="dstFolder">Destination folder.</param>
		void	CopyRelatedLogFiles(DataFileFolder srcFolder, DataFileFolder dstFolder);

		/// <summary>
		/// Deletes existing related files of an existing file.
		/// </summary>
		/// <param name="baseFileFullPath">Existing file full path (no missing components)</param>
		/// <param name="protocolType">Protocol type of file.</param>
		void	DeleteRelatedFiles(string baseFileFullPath, int protocolType);

		/// <summary>
		/// Checks if file has related files (other than itself).
		/// </summary>
		/// <param name="baseFileFullPath">File full path.</param>
		/// <param name="protocolType">Protocol type of file.</param>
		/// <returns>True if file has related files (other than itself).</returns>
		bool	ExistRelatedFiles(string baseFileFullPath, int protocolType);

		/// <summary>
		/// Gets a list with existing file paths of a specified one.
		/// </summary>
		/// <param name="baseFileFullPath">Existing file full path (with extension at the end).</param>
		/// <param name="protocolType">Protocol type of file.</param>
		/// <returns>A list of file paths (with specified path included).</returns>
		List<string> GetExistFiles(string baseFileFullPath, int protocolType);

		/// <summary>
		/// Gets a list with existing response file paths of a specified one.
		/// </summary>
		/// <param name="baseFileFullPath">Existing file full path (with extension at the end).</param>
		/// <param name="protocolType">Protocol type of file.</param>
		/// <returns>A list of file paths (with specified path included).</returns>
		List<string> GetExistRelatedFiles(string baseFileFullPath, int protocolType);

        /// <summary>
        /// Gets a list with existing response file paths of a specified one.
        /// </summary>
        /// <param name="baseFileFullPath">Existing file full path (with extension at the end).</param>
        /// <param name="protocolType">Protocol type of file.</param>
        /// <param name="returnFullPath">Indicates wether the file paths are returned as a full path or file name</param>
        /// <returns>A list of file paths (with specified path included).</returns>
        List<string> GetExistRelatedFiles(string baseFileFullPath, int protocolType, bool returnFullPath);

        /// <summary>
        /// Gets a list of file paths that are read-only from a specified file path.
        /// </summary>
        /// <param name="baseFileFullPath">Existing file full path (with extension at the end).</param>
        /// <param name="protocolType">Protocol type of file.</param>
        /// <returns>A list of read-only file paths.</returns>
        string[] CheckReadOnlyFiles(string baseFileFullPath, int protocolType);

		/// <summary>
		/// Validates an editor for a specific file type.
		/// </summary>
		/// <param name="editor">Editor to be validated.</param>
		/// <param name="repair">If true when the editor is invalid it will be repaired.</param>
		/// <returns>True if the editor if new one was added; otherwise false.</returns>
		bool	ValidateEditor(IFileEditor editor, bool repair);

        /// <summary>
		/// Launches an external file editor.
		/// </summary>
        /// <param name="editor">External file editor.</param>
        /// <param name="arguments">Arguments to pass to launching application.</param>
        void LaunchExternalEditor(FileExternalEditor editor, string arguments = "");

        /// <summary>
        /// Editor a text file.
        /// </summary>
        /// <param name="fileFullPath">The text file location.</param>
        /// <param name="panel">The Panel the Editor will use</param>
        /// <returns>True if the file was editored; otherwise false.</returns>
        bool OpenTextFile(string fileFullPath, DockPanel panel);

        /// <summary>
        /// Checks if there is a suitable editor for opening text files.
        /// </summary>
        bool CheckTextEditor();

		/// <summary>
		/// Removes from a specific list of files the opened files from the list.
		/// </summary>
		/// <param name="files">List of files.</param>
		/// <returns>List of opened files.</returns>
        IFileProxy[] CheckOpenedFiles(IFileProxy[] files);

        /// <summary>
        /// Repairs the files manager file types and file editors
        /// </summary>
        /// <param name="onlyEditors">Indicates if only editors should be repaired ready when file types were not corrupted.</param>
        void Repair(bool onlyEditors);

		/// <summary>
		/// Repairs if necessary the file types.
		/// </summary>
		void	RepairTypes();

		/// <summary>
		/// Initializes the manager.
		/// </summary>
		/// <param name="path">Files manager path.</param>
		void	Initialize(string path);
		/// <summary>
		/// Adds the editors that are not defaults. When repair is true, invalid entries are
		/// repaired as they are added.
		/// </summary>
		void    AddNonDefaultEditors(bool repair);
    
		/// <summary>
		/// Loads the manager file.
		/// </summary>
		void Load();
		/// <summary>
		/// Saves the manager file.
		/// </summary>
		void Save();
		/// <summary>
		/// Saves the manager file.
		/// </summary>
		void Save(bool sEvent);

		/// <summary>
		/// Installs a new file type.
		/// </summary>
		/// <param name="extenstion">File type extensions.</param>
		/// <param name="protocolType">File type content.</param>
		/// <param name="name">Name of the file type (primary).</param>
		/// <returns>Reference to new installed FileType object.</returns>
		FileType	InstallFileType(string extenstion, int protocolType, string name);
		/// <summary>
		/// Returns the editors in the order the manager presents them.
		/// </summary>
		List<IFileEditor> SortEditors(List<IFileEditor> editorsList);

        /// <summary>
        /// Check ModBus Installation Path
        /// </summary>
        string ModbusInstallationPath { get; }

        /// <summary>
        /// Check Courier Installation Path
        /// </summary>
        string CourierInstallationPath { get; }

        /// <summary>
        /// Check IEC103 Installation Path
        /// </summary>
        string IEC103InstallationPath { get; }

    }
    /// <summary>
    /// Interface to be implemented by file editors.
    /// </summary>
    public interface IFileEditor
    {
        /// <summary>
        /// Gets/sets the editor name.
        /// </summary>
        string Name { get; set; }
        /// <summary>
        /// Gets a value indicating wether the editor is an external one.
        /// </summary>
        bool IsExternal { get; }
        /// <summary>
        /// Gets a value indicating wether already opened files can be viewed using this editor or not.
        /// </summary>
        bool SingleInstanceAllowed { get; }

        /// <summary>
        /// Merges files
        /// </summary>
        /// <param name="srcFileProxy">Source file (that was modified)</param>
        /// <param name="dstFileProxy">Destination file (that needs the be merged)</param>
        /// <returns></returns>
        bool MergeFiles(IFileProxy srcFileProxy, IFileProxy dstFileProxy);
        
        /// <summary>
        /// Try to open file using FilesManager reference.
        /// Returned value: True - operation succeded; False - Otherwise.
        /// </summary>
        bool OpenFile(IFileProxy fileProxy);
        /// <summary>
        /// Try to open file using FilesManager reference and provided panel for displaying the contents.
        /// Returned value: True- operation succeded; False - Otherwise.
        /// </summary>
        bool OpenFile(DockPanel panel, string path);
        /// <summary>
        /// Try to open file using FilesManager reference and provided panel for displaying the contents.
        /// Returned value: True - operation succeded; False - Otherwise.
        /// </summary>
        bool OpenFile(DockPanel panel, IFileProxy fileProxy);
        /// <summary>
        /// Try to open file using FilesManager reference and provided panel for displaying the contents.
        /// </summary>
        /// <param name="panel">Panel to be used by internal editor</param>
        /// <param name="fileProxy">Target file proxy</param>
        /// <param name="extension">Extension of the target file proxy</param>
        /// <returns>Returns True if could open the file, False otherwise</returns>
        bool OpenFile(DockPanel panel, IFileProxy fileProxy, string extension);
        /// <summary>
        /// Try to open file using FilesManager reference and provided panel for displaying the contents.
        /// Returned value: True - operation succeded; False - Otherwise.
        /// </summary>
        bool OpenFileWithParm(DockPanel panel, IFileProxy fileProxy, object parameters);
        /// <summary>
        /// Try to open file using FilesManager reference and provided panel for displaying the contents.
        /// Returned value: True - operation succeded; False - Otherwise.
        /// </summary>
        bool OpenFileInLanguage(DockPanel panel, IFileProxy fileProxy, string language);
        /// <summary>
        /// Try to open file using FilesManager reference, provided panel for displaying the contents and 
        /// data model to use to display the proxy.
        /// Returned value: True - operation succeded; False - Otherwise.
        /// </summary>
        bool OpenFileWithDataModel(DockPanel panel, IFileProxy fileProxy, string dataModel);
    }
    /// <summary>
    /// Interface to be implemented by editors users.
    /// </summary>
    public interface IInternalEditor
    {
		/// <summary>
		/// Gets/sets editor parameters. 
		/// </summary>
		object Parameters { get; set; }
        /// <summary>
        /// Gets/sets a reference to a file proxy.
        /// </summary>
        IFileProxy FileProxy { get; set; }
        /// <summary>
        /// Try to show file using FilesManager reference and provided panel for displaying contents.
        /// </summary>
        void Show(DockPanel panel);
        /// <summary>
        /// Try to open file using FilesManager reference and provided proxy.
        /// </summary>
        void LoadData(IFileProxy proxy);
    }
	/// <summary>
	/// Extends the IInternalEditor interface by including Language property handling.
	/// </summary>
	public interface IInternalEditorWithLanguage : IInternalEditor
	{
		/// <summary>
		/// Gets/sets editor language.
		/// </summary>
		string Language { get; set; }

		/// <summary>
		/// Gets/sets editor data model.
		/// </summary>
		string DataModel { get; set; }

        /// <summary>
        /// Indicates if a file can be merged into a document.
        /// Returned value: True - operation succeded; False - Otherwise.
        /// </summary>
        bool MergeFile(IFileProxy proxy);
    }
    /// <summary>
	/// Common interface for all editors using absttract data file (AFileTyped).
    /// Provides access to linked source file.
	/// </summary>
    public interface IInternalTypedFileEditor
    {
        /// <summary>
        /// The typed source file this editor is linked to.
        /// </summary>
        AFileTyped TypedFile { get; }
    }

    /// <summary>
    /// Common interface for all file comparators classes that uses a document.
    /// </summary>
    public interface IFileComparatorDocument
    {
        /// <summary>
        /// Try to show file using FilesManager reference and provided panel for displaying contents.
        /// </summary>
        void Show(DockPanel panel);
        /// <summary>
        /// Try to open file using FilesManager reference and provided proxy.
        /// </summary>
        void LoadData(IFileProxy proxyA, IFileProxy proxyB);
    }
    #endregion
}
