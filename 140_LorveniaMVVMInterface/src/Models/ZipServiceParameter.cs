using System.Collections.Generic;

namespace Lorvenia.MVVM.Interface.Models
{
    /// <summary>
    /// The archive to write and the files it holds.
    /// </summary>
    public class ZipServiceParameter
    {
        public string Output { get; set; }

        public List<ZipServiceFilename> PathsInclude { get; set; }
    }
}
