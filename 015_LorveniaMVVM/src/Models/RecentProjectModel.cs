using System;
using System.IO;

namespace Lorvenia.MVVM.Models
{
    /// <summary>
    /// A recently opened project: its name, file and when it was last opened.
    /// </summary>
    public class RecentProjectModel
    {
        public string Name { get; set; }

        public string Path { get; set; }

        public DateTime LastOpen { get; set; }

        /// <summary>
        /// When the project file was last written; DateTime.MinValue when it is gone.
        /// </summary>
        public DateTime DateModified => File.Exists(Path) ? File.GetLastWriteTime(Path) : DateTime.MinValue;
    }
}
