/*
 * Wraps SharpCompress to unpack and pack zip archives. DecompressFile writes each file entry below
 * outputDirectory, keeping the entry's subfolders unless intoOneFolder is set. It skips entries
 * whose target resolves outside outputDirectory and gives entries whose key contains '?' a
 * numbered name. It does nothing for input that is not a zip. Save packs a folder tree into one
 * archive, optionally leaving out one nested zip.
 */
using SharpCompress.Archives;
using SharpCompress.Archives.Zip;
using SharpCompress.Common;
using SharpCompress.Writers;
using System;
using System.IO;
using System.Linq;

namespace VelraBex.Common.Common.Utils
{
    public static class ZipHelper
    {
        private const char QuestionMark = '?';

        public static void DecompressFile(string compressedFile, string outputDirectory, bool intoOneFolder = false)
        {
            if (ZipArchive.IsZipFile(compressedFile))
            {
                // A running number appended to '?' entries keeps their names distinct. Keys
                // "a?.txt" and "b?.txt" become "a.txt1" and "b.txt2".
                var prefix = 1;
                using (var archive = ZipArchive.Open(compressedFile))
                {
                    foreach (var entry in archive.Entries)
                    {
                        if (!entry.IsDirectory)
                        {
                            // intoOneFolder drops entry subfolders, so entries with the same name
                            // end up in the same place.
                            var outputFile = intoOneFolder ? outputDirectory : Path.Combine(outputDirectory, Path.GetDirectoryName(entry.Key));
                            // Checks the entry's folder. A key like "../x/f.txt" resolves above
                            // outputDirectory and is skipped.
                            if (!IsWithinDirectory(outputDirectory, outputFile))
                            {
                                continue;
                            }

                            if (!Directory.Exists(outputFile))
                            {
                                Directory.CreateDirectory(outputFile);
                            }

                            // '?' cannot appear in a Windows file name, so it is removed and the
                            // counter is appended instead.
                            if (entry.Key.Contains(QuestionMark))
                            {
                                var targetFile = Path.Combine(outputFile, $"{Path.GetFileName(entry.Key.Replace(QuestionMark.ToString(), string.Empty))}{prefix++}");
                                // Checked again because the file name of the key, not only its
                                // directory, is combined here.
                                if (IsWithinDirectory(outputDirectory, targetFile))
                                {
                                    entry.WriteToFile(targetFile);
                                }
                            }
                            else
                            {
                                entry.WriteToDirectory(outputFile);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Both paths are made full and given exactly one trailing separator. That way "out2" does
        /// not count as inside "out", while "out" itself does. The comparison ignores case, and
        /// null or empty paths mean the current directory.
        /// </summary>
        private static bool IsWithinDirectory(string baseDirectory, string path)
        {
            var basePath = Path.GetFullPath(string.IsNullOrEmpty(baseDirectory) ? "." : baseDirectory)
                .TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            var fullPath = Path.GetFullPath(string.IsNullOrEmpty(path) ? "." : path)
                .TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;

            return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Any exception, such as a missing file, yields false. DecompressFile calls
        /// ZipArchive.IsZipFile directly, so there such errors propagate.
        /// </summary>
        public static bool IsZipFile(string fileName)
        {
            try
            {
                return ZipArchive.IsZipFile(fileName);
            }
            catch  
            {
                return false;
            }
        }

        public static void Save(string sourceDirectoryPath, string targetDirectoryPath, bool removeInternalZip = false)
        {
            using (var zip = ZipArchive.Create())
            {
                // Adds every file below the source folder, with keys relative to it.
                zip.AddAllFromDirectory(sourceDirectoryPath, "*.*", SearchOption.AllDirectories);

                if (removeInternalZip)
                {
                    // Only the first entry with a ".zip" extension (case-sensitive) is considered,
                    // and it is removed only if it exists at that relative path under the source
                    // folder.
                    var zipFile = zip.Entries.FirstOrDefault(file => Path.GetExtension(file.Key) == ".zip");
                    if (zipFile != null && File.Exists(Path.Combine(sourceDirectoryPath, zipFile.Key)))
                    {
                        zip.RemoveEntry(zipFile);
                    }
                }

                // The given path receives the archive file itself.
                zip.SaveTo(targetDirectoryPath, CompressionType.Deflate);
            }
        }
    }
}
