/*
 * Static helpers for module loading: one checks that a path string is well formed, and one finds
 * an already loaded assembly by its file location.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;

namespace Studio.Infrastructure
{
    class ModuleToolbox
    {
        private ModuleToolbox()
        {
        }

        /// <summary>
        /// Rejects null or empty strings, any invalid path character, and invalid file-name
        /// characters in the last segment; an exception from these checks also gives false. It does
        /// not check whether the file exists.
        /// </summary>
        public static bool CheckPathForm(string path)
        {
            try
            {
                if (string.IsNullOrEmpty(path))
                    return false;

                char[] invalidPathChars = Path.GetInvalidPathChars();
                if (path.LastIndexOfAny(invalidPathChars) >= 0)
                    return false;

                String moduleFileName = Path.GetFileName(path);
                if (!string.IsNullOrEmpty(moduleFileName))
                {
                    char[] invalidFilenames = Path.GetInvalidFileNameChars();
                    if (moduleFileName.LastIndexOfAny(invalidFilenames) >= 0)
                        return false;
                }
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }

        public static Assembly GetAssembly(string location)
        {
            // Dynamic assemblies are excluded because reading their Location throws.
            Assembly[] loadedAssemblies = AppDomain.CurrentDomain.GetAssemblies()
                                                          .Where(p => !p.IsDynamic)
                                                          .ToArray();
            foreach (Assembly loadedAssembly in loadedAssemblies)
            {
                // The comparison is exact and case-sensitive, so C:\App\a.dll does not match
                // c:\app\a.dll, and the first match wins.
                if (loadedAssembly.Location.Equals(location))
                {
                    return loadedAssembly;
                }
            }
            return null;
        }
    }
}
