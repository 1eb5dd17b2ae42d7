using System;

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
    }
}
