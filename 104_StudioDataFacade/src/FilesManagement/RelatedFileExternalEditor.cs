using System;
using Studio.Data.Library;
using WinFormsUI.Docking;

namespace Studio.Data.Facade.FilesManagement
{
	/// <summary>
	/// Used to handle context dependent editors
	/// </summary>
	public class RelatedFileExternalEditor : IFileEditor
	{
		/// <summary>
		/// Wraps an existing external editor so a context can carry its own argument string; the
		/// arguments are copied once here, so later edits to the wrapped editor's arguments are not
		/// seen.
		/// </summary>
		public RelatedFileExternalEditor(FileExternalEditor relatedEditor)
		{
			if (relatedEditor == null)
			{
				throw new ArgumentNullException();
			}
            RelatedEditor = relatedEditor;
			Arguments = relatedEditor.Arguments;
		}
        
		/// <summary>
		/// Returns related editor
		/// </summary>
		public FileExternalEditor RelatedEditor { get; private set; }

		/// <summary>
        /// Gets or Sets P740DataModel editor arguments
		/// </summary>
		public string Arguments { get; set; }


		#region IFileEditor Members
		/// <summary>
		/// Name for this editor
		/// </summary>
		public string Name
		{
			get
			{
				// Name reads and writes through to the wrapped editor, so renaming here renames
				// the shared editor too.
				return RelatedEditor.Name;
			}

			set
			{
				RelatedEditor.Name = value;
			}
		}

		/// <summary>
		/// Merges source file with destination file
		/// </summary>
		/// <param name="srcFileProxy"></param>
		/// <param name="dstFileProxy"></param>
		/// <returns></returns>
		public bool MergeFiles(IFileProxy srcFileProxy, IFileProxy dstFileProxy)
		{
			// Merging is not supported through this wrapper; callers get false.
			return false;
		}

		/// <summary>
		/// Open a file in this editor
		/// </summary>
		/// <param name="proxy"></param>
		/// <returns></returns>
		public bool OpenFile(IFileProxy proxy)
		{
			// Opening from a proxy without a panel is not supported; callers get false.
			return false;
		}

		/// <summary>
		/// Open a file in this editor
		/// </summary>
		/// <param name="path"></param>
		/// <returns></returns>
		public bool OpenFile(DockPanel panel, string path)
		{
			// Passes this wrapper's own arguments instead of the wrapped editor's.
			return ((FileExternalEditor)RelatedEditor).OpenFile(panel, path, Arguments);
		}

		/// <summary>
		/// Open a file in this editor on the specified panel
		/// </summary>
		/// <param name="panel"></param>
		/// <param name="proxy"></param>
		/// <returns></returns>
		public bool OpenFile(DockPanel panel, IFileProxy proxy, string extension)
		{
            return ((FileExternalEditor)RelatedEditor).OpenFile(panel, proxy, Arguments, extension);
		}

        /// <summary>
        /// Open a file in this editor on the specified panel
        /// </summary>
        /// <param name="panel"></param>
        /// <param name="proxy"></param>
        /// <returns></returns>
        public bool OpenFile(DockPanel panel, IFileProxy proxy)
        {
            // Dispatches through the FileAbstractEditor overload, so the wrapped editor's override
            // of that signature decides how the file opens.
            return ((FileAbstractEditor)RelatedEditor).OpenFile(panel, proxy, Arguments);
        }

		/// <summary>
		/// Open a file in this editor in the specified language
		/// </summary>
		/// <param name="panel"></param>
		/// <param name="proxy"></param>
		/// <param name="language"></param>
		/// <returns></returns>
		public bool OpenFileInLanguage(DockPanel panel, IFileProxy proxy, string language)
        {
            // The language parameter is not forwarded; the file opens exactly as the plain
            // panel-and-proxy overload would.
            return ((FileAbstractEditor)RelatedEditor).OpenFile(panel, proxy, Arguments);
        }

	    public bool OpenFileWithDataModel(DockPanel panel, IFileProxy proxy, string dataModel)
	    {
	        // The data model parameter is not forwarded; only the stored arguments reach the
	        // editor.
	        return ((FileAbstractEditor) RelatedEditor).OpenFile(panel, proxy, Arguments);
	    }

        public bool OpenFileWithParm(DockPanel panel, IFileProxy fileProxy, object parameters)
        {
            // The parameters object is not forwarded; only the stored arguments reach the editor.
            return ((FileAbstractEditor)RelatedEditor).OpenFile(panel, fileProxy, Arguments);
        }
	    #endregion
        
		/// <summary>
		/// Is external
		/// </summary>
		public bool IsExternal
		{
			get
			{
				// IsExternal, LockStudio and SingleInstanceAllowed all come straight from the
				// wrapped editor.
				return RelatedEditor.IsExternal;
			}
		}

		/// <summary>
		/// Lock studio while editor is opened
		/// </summary>
		public bool LockStudio
		{
			get { return RelatedEditor.LockStudio; }
		}

		public bool SingleInstanceAllowed
		{
            get { return RelatedEditor.SingleInstanceAllowed; }		    
		}
	}
}
