/*
 * Finds a zip entry by path, treating forward slashes and backslashes as the same and comparing
 * the rest case-sensitively. Returns null when nothing matches, and Single throws if two entries
 * match after normalizing.
 */
using System.IO.Compression;
using System.Linq;

namespace TORVATRA.Driver.Common
{
    static class ZipHelper
    {        
        public static ZipArchiveEntry GetEntryInvariantPathSeparator(this ZipArchive ob, string fullPath) 
        {
            var normalizedFullPath = fullPath.Replace("/", "\\");

            var entries = ob.Entries.Where(x => x.FullName.Replace("/", "\\").Equals(normalizedFullPath));

            if (entries.Count() == 0)
            {
                return null;
            }

            return entries.Single();
        }
    }
}
