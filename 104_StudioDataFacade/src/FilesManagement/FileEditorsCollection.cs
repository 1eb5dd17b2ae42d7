using System.Collections.Generic;
using System.Collections.ObjectModel;
using Studio.Data.Library;

namespace Studio.Data.Facade.FilesManagement
{
	/// <summary>
	/// Editing file with file editor.
	/// 
	/// Usage:
	/// <c>
	/// FileEditorsCollection editors = new FileEditorsCollection();
	/// editors.Add(...);
	/// 
	/// IFileProxy fileProxy = ...;
	/// IFileEditor editor = editors.GetEditorFor(fileProxy);
	/// editor.OpenFile(fileProxy);
	/// </c>
	/// </summary>
	public class FileEditorsCollection : KeyedCollection<string, IFileEditor>
	{

		#region Protected methods -------------------------------------------------
	
        /// <summary>
        /// Gets the key of the given editor.
        /// </summary>
        /// <param name="item">The file editor.</param>
        /// <returns>The name of the editor.</returns>
		protected override string GetKeyForItem(IFileEditor item)
		{
			// The key is the display name, not IDName. Adding two editors with the same name
			// throws ArgumentException.
			return item.Name;
		}

        /// <summary>
        /// Adds file editor.
        /// </summary>
        /// <param name="id">Unique name of editor.</param>
        /// <param name="name">Name of editor.</param>
        /// <param name="path">Path to the executable file.</param>
        /// <param name="arguments">Start arguments to use.</param>
        /// <returns>Created and added to the collection file editor.</returns>
		public IFileEditor Add(string id, string name, string path, string arguments)
		{
			// By default a newly added external editor locks the studio while it runs.
			return Add(id, name, path, arguments, true);
		}

        /// <summary>
        /// Adds file editor.
        /// </summary>
        /// <param name="id">Unique name of editor</param>
        /// <param name="name">Name of editor.</param>
        /// <param name="path">Path to the executable file.</param>
        /// <param name="arguments">Start arguments to use.</param>
        /// <param name="lockStudio">True, if Studio should be lock during editor run. False, if not.</param>
        /// <returns>Created and added to the collection file editor.</returns>
		public IFileEditor Add(string id, string name, string path, string arguments, bool lockStudio)
		{
			FileExternalEditor editor = EditorCreator.CreateExternalEditor(id, name, path, arguments, lockStudio);
			Add(editor);
			return editor;
		}

        /// <summary>
        /// Returns a read-only wrapper for the current collection.
        /// </summary>
        /// <returns></returns>
        public ReadOnlyCollection<IFileEditor> AsReadOnly()
        {
            return new ReadOnlyCollection<IFileEditor>(this);
        }

        /// <summary>
        /// Fin a FileEditor in External Program List use the IDName.
        /// </summary>
        /// <param name="nameId">[in] use to find the sqlEditorTable's element of ID column.</param>
        /// <param name="index">[out] in the external Editor List's index.</param>
        /// <returns> this element is found in this List.</returns>
        public bool ContainsId(string nameId, ref int index)
        {
            // Only external editors are searched. The cast is safe because IsExternal is true only
            // for FileExternalEditor among the shown editors.
            foreach (IFileEditor editor in Items)
            {
                if (editor.IsExternal)
                {
                    // The comparison is ordinal and case-sensitive. IDName falls back to Name when
                    // no ID was set.
                    if (nameId.Equals((editor as FileExternalEditor).IDName))
                    {
                        // IndexOf repeats the scan. The position is only meaningful until the
                        // collection is reordered by SortedList, ReversSortedList or RevertedList.
                        index = Items.IndexOf(editor);
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// find sqlEditorTable's order column mactimum Value.
        /// </summary>
        /// <returns>the order mactimum Value.</returns>
        public int MaximumOrder()
        {
            // The maximum starts at 0, so with no external editors, or only ones with negative
            // Order such as -1, the result is 0.
            var supremum = 0;
            foreach (IFileEditor editor in Items)
            {
                if (editor.IsExternal)
                {
                    FileExternalEditor ed = (editor as FileExternalEditor);
                    if (ed.Order > supremum)
                    {
                        supremum=ed.Order;
                    }
                }
            }
            return supremum;
        }

        #endregion

        /// <summary>
        /// get Sorted List 
        /// </summary>
        public List<IFileEditor> SortedList
        {
            get
            {
                // Sorting happens in place on the backing list, so reading this property reorders
                // the collection itself and returns it, not a copy. The fallback path returns an
                // empty list.
                var realLis = Items as List<IFileEditor>;
                if (realLis != null)
                {
                    realLis.Sort(new EditorsSorter());
                    return realLis;
                }
                return new List<IFileEditor>();
            }
        }

        /// <summary>
        /// Returns sorted reverse list. Only <c>List</c> can be sorted.
        /// </summary>
        public List<IFileEditor> ReversSortedList
        {
            get
            {
                var realLis = Items as List<IFileEditor>;
                if (realLis != null)
                {
                    // This also sorts in place, so the last of SortedList or ReversSortedList to
                    // be read sets the stored order.
                    realLis.Sort(new EditorsSorter(true));
                    return realLis;
                }
                return new List<IFileEditor>();
            }
        }

        /// <summary>
        /// Returns List in reverted (inverted) order.
        /// Only <c>List</c> can be reverted.
        /// </summary>
        public List<IFileEditor> RevertedList
        {
            get
            {
                var realLis = Items as List<IFileEditor>;
                if (realLis != null)
                {
                    // Reverse works in place, so each read flips the stored order. Reading it
                    // twice restores the original order.
                    realLis.Reverse();
                    return realLis;
                }
                return new List<IFileEditor>();
            }
        }
	} //-- FileEditorsCollection
} //-- Studio.Data.Facade.FilesManagement
