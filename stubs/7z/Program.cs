// Stand-in for 7z.exe, the 7-Zip command line (not to be had here), with only the commands the data-model driver
// runs: "x <archive> -o<dir> [files...] [-aoa]" extracts (7z or zip archives, through SharpCompress) and
// "a <archive> <paths...> [-r] [switches]" adds files and folders; the archives it writes are zip archives.
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using SharpCompress.Archives;
using SharpCompress.Common;

namespace SevenZip
{
    internal static class Program
    {
        private static int Main(string[] args)
        {
            string[] names = args.Skip(1).Where(a => !a.StartsWith("-")).ToArray();
            if (args.Length < 2 || names.Length == 0)
            {
                return 7;
            }

            try
            {
                if (args[0] == "x")
                {
                    string output = args.Where(a => a.StartsWith("-o")).Select(a => a.Substring(2)).DefaultIfEmpty(Environment.CurrentDirectory).First();
                    string[] wanted = names.Skip(1).Select(n => n.Replace('\\', '/')).ToArray();
                    using (IArchive archive = ArchiveFactory.Open(names[0]))
                    {
                        foreach (IArchiveEntry entry in archive.Entries.Where(e => !e.IsDirectory))
                        {
                            // As 7-Zip does, a leading separator of an entry's path is dropped (the path stays below the output folder).
                            string key = entry.Key.Replace('\\', '/').TrimStart('/');
                            if (wanted.Length == 0 || wanted.Contains(key, StringComparer.OrdinalIgnoreCase))
                            {
                                string target = Path.Combine(output, key);
                                Directory.CreateDirectory(Path.GetDirectoryName(target));
                                entry.WriteToFile(target, new ExtractionOptions { Overwrite = true });
                            }
                        }
                    }
                    return 0;
                }

                if (args[0] == "a")
                {
                    using (ZipArchive archive = ZipFile.Open(names[0], File.Exists(names[0]) ? ZipArchiveMode.Update : ZipArchiveMode.Create))
                    {
                        foreach (string path in names.Skip(1))
                        {
                            if (Directory.Exists(path))
                            {
                                string root = Path.GetDirectoryName(Path.GetFullPath(path).TrimEnd(Path.DirectorySeparatorChar));
                                foreach (string file in Directory.GetFiles(path, "*", SearchOption.AllDirectories))
                                {
                                    archive.CreateEntryFromFile(file, Path.GetFullPath(file).Substring(root.Length + 1).Replace('\\', '/'));
                                }
                            }
                            else
                            {
                                archive.CreateEntryFromFile(path, Path.GetFileName(path));
                            }
                        }
                    }
                    return 0;
                }
                return 7;
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine(ex.Message);
                return 2;
            }
        }
    }
}
