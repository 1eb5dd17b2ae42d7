using System;
using System.Collections.Generic;

namespace Studio.Data.Facade.FilesManagement
{
    /// <summary>
    /// Sort any list of external file editors by the order. 
    /// </summary>
	public class EditorsSorter : IComparer<IFileEditor>
	{
		#region Constructor and Destructor

		/// <summary>
		/// Constructor
		/// </summary>
		public EditorsSorter() : this(false)
		{
		}

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="reverse">When <c>true</c> then reverse sorting.</param>
		public EditorsSorter(bool reverse)
		{
            if (reverse)
            {
                mSortingDirection = -1;
            }
		}
		#endregion

		#region Public methods

        /// <summary>
        /// Compares two file editors.
        /// </summary>
        /// <param name="x">First file editor.</param>
        /// <param name="y">Second file eidtor.</param>
        /// <returns>Compare result:
        /// -1 when x greater than y,
        /// 0 when x equal y
        /// 1 when x less than y.
        /// </returns>
		public int Compare(IFileEditor x, IFileEditor y)
		{
			// A null is treated as equal to anything. This does not give a consistent order if
			// nulls are present.
			if(x == null || y == null)
			{
				return 0;
			}

			FileExternalEditor editor1 = x as FileExternalEditor;
			FileExternalEditor editor2 = y as FileExternalEditor;

			if(editor1 == null && editor2 == null)
			{
				return 0;
			}
			// Editors that are not external sort after external ones. This is not affected by
			// reverse mode, so they stay last in both directions.
			if(editor1 == null)
			{
				return 1;
			}
			if(editor2 == null)
			{
				return -1;
			}

			if(editor1.Order == editor2.Order)
			{
				// When Orders are equal, the tie is broken by culture-sensitive name comparison.
				// For example, names "A" and "B" with Order 2 compare as -1, or as 1 when
				// reversed.
				return mSortingDirection * editor1.Name.CompareTo(editor2.Name);
			}

			// The Order difference is used as the result. For example, 5 - 2 = 3 means x sorts
			// after y. Extreme Order values can overflow the subtraction.
			return mSortingDirection * (editor1.Order - editor2.Order);
		}
		#endregion

        #region Private attributes
		private int mSortingDirection = 1;
		#endregion
	}
}
