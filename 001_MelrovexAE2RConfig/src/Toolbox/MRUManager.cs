/*
 * Keeps an in-memory list of recently used file paths, newest first, and stores it under a named
 * sub-key of the application's current-user registry key through AppRegistry. Load reads the entry
 * limit and then the values "File0", "File1" and so on, skipping duplicates; AddMRUItem moves or
 * inserts a path at the front and trims the list; Save writes the entries back by position, so the
 * same names are read next time. ShortenPathName is a standalone helper that abbreviates a path
 * for display by replacing directories, or the end of the file name, with "...".
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using Microsoft.Win32;

namespace Melrovex.AE2RConfig.Toolbox
{
    public class MRUManager
    {
        private int maxEntries;
        private string registryKeyName;
        private readonly string MaxEntriesRegName = "MaxEntries";
        private List<string> data;

        public MRUManager()
        {
            data = new List<string>();
            registryKeyName = "MRU";
            maxEntries = 5;
        }

        public int Count => data.Count;

        public string[] Data => (string[])data.ToArray().Clone();

        public string RegistryKeyName
        {
            get { return registryKeyName; }
            set
            {
                // A blank or whitespace-only name becomes null, which makes Load and Save skip the
                // registry entirely.
                registryKeyName = value.Trim();
                if (registryKeyName.Length == 0)
                    registryKeyName = null;
            }
        }

        /// <summary>
        /// Static function to shorten a path by skipping some nodes
        /// (directories). "c:\dir1\dir2\dir3\file.xml" becomes 
        /// "c:\dir1\...\file.xml".
        /// </summary>
        /// <param name="pathName">Path to shorten.</param>
        /// <param name="maxLength">Char max number of character of 
        /// the resulting string.</param>
        /// <returns>Shortened string.</returns>
        public static string ShortenPathName(string pathName, int maxLength)
        {
            string result;
            string root;
            string[] parts;
            int last;

            if (pathName.Length <= maxLength)
                return pathName; // good the way it is

            // get drive
            root = Path.GetPathRoot(pathName);
            // A root longer than three characters, such as a UNC "\\server\share" root, gets a
            // separator appended so the Substring below also skips it.
            if (root.Length > 3)
                root += Path.DirectorySeparatorChar;

            // get rest of path
            parts = pathName.Substring(root.Length).Split(new char[]
            {
                Path.DirectorySeparatorChar,
                Path.AltDirectorySeparatorChar
            });
            last = parts.GetLength(0) - 1;
            // A single part of five characters or fewer falls through and the path is returned
            // unchanged; for example, with root "c:\" and maxLength 9 or less, a longer part
            // becomes "c:\" plus its first three characters plus "...".
            if (parts.GetLength(0) == 1)
            {
                if (parts[0].Length > 5)
                {
                    if (root.Length + 6 >= maxLength)
                        return root + parts[0].Substring(0, 3) + "...";
                    return pathName.Substring(0, maxLength - 3) + "...";
                }
            }
            else if (root.Length + 4 + parts[last].Length > maxLength)
            {
                // can shorten the actual filename as well
                result = root + @"...\";
                // The file name alone is too long, so it is cut. Example: maxLength 20, root
                // "c:\", so result is "c:\...\" (7 chars); a 20-char name keeps 20-7-3 = 10 chars,
                // giving a 20-char string.
                int length = parts[last].Length;
                if (length < 6)
                    return result + parts[last];
                if (result.Length + 6 >= maxLength)
                    length = 3;
                else
                    length = maxLength - result.Length - 3;
                result += parts[last].Substring(0, length) + "...";
                return result;
            }
            else
            {
                // With one directory and a file name, the directory is replaced by "...".
                if (parts.GetLength(0) == 2)
                    return root + "..." + Path.DirectorySeparatorChar
                        + parts[last];

                // greedy algorithm
                int i;
                int maxL = 0;  // length of the longest part in the middle
                int maxIndex = 0;  // index of the longest part in the middle
                int newLength;
                int end;

                // Finds the longest directory before the file name; on ties the first one wins
                // because the comparison is strict.
                for (i = 0; i < last; i++)
                {
                    if (parts[i].Length > maxL)
                    {
                        maxIndex = i;
                        maxL = parts[i].Length;
                    }
                }

                // Estimates the length after replacing the longest directory by "..."; the loop
                // then widens the removed range, alternately toward the start and toward the file
                // name, until the estimate fits or both ends are reached.
                newLength = pathName.Length - maxL + 3;
                end = maxIndex + 1;
                while (newLength > maxLength)
                {
                    if (maxIndex > 0)
                    {
                        newLength -= (parts[--maxIndex].Length - 1);
                    }

                    if (newLength <= maxLength)
                        break;

                    if (end < last)
                    {
                        newLength -= (parts[++end].Length - 1);
                    }

                    if (maxIndex == 0 && end == last)
                        break;
                }

                // Rebuilds the path from the directories before the removed range, "...\", the
                // directories after it and the file name.
                result = root;
                for (i = 0; i < maxIndex; i++)
                {
                    result += parts[i];
                    result += @"\";
                }
                result += @"...\";
                for (i = end; i < last; i++)
                {
                    result += parts[i];
                    result += @"\";
                }
                result += parts[last];

                return result;
            }

            // can't be shortened
            return pathName;
        }

        public void Load()
        {
            LoadFromRegistry();
        }

        public void Save()
        {
            SaveToRegistry();
        }

        /// <summary>
        /// A path already present is moved to the front instead of duplicated; the comparison is
        /// case-sensitive.
        /// </summary>
        public void AddMRUItem(string fileName)
        {
            if (data.Contains(fileName))
                data.Remove(fileName);

            data.Insert(0, fileName);
            for (int i = maxEntries; i < data.Count; i++)
                data.RemoveAt(i);
        }

        /// <summary>
        /// The limit is read as a string value from the main application key; a missing, non-string
        /// or unparsable value falls back to 5.
        /// </summary>
        private int GetMaxEntriesFromRegistry()
        {
            try
            {
                string value = AppRegistry.GetValue<string>(MaxEntriesRegName);

                return Int32.Parse(value, CultureInfo.InvariantCulture);
            }
            catch
            {
            }

            return 5;
        }

        private void LoadFromRegistry()
        {
            // The limit is refreshed on every Load and also governs later trimming in AddMRUItem.
            maxEntries = GetMaxEntriesFromRegistry();

            if (registryKeyName != null)
            {
                data.Clear();
                RegistryKey key = AppRegistry.OpenCurrUserSubKey(registryKeyName);
                if (key != null)
                {
                    // Missing or non-string values leave gaps that are skipped, so the remaining
                    // entries keep their order.
                    for (int i = 0; i < maxEntries; i++)
                    {
                        string str = key.GetValue("File" + i.ToString()) as string;
                        if (null != str)
                            if (!data.Contains(str))
                                data.Add(str);
                    }
                    key.Close();
                }
            }
        }

        private void SaveToRegistry()
        {
            if (registryKeyName != null)
            {
                RegistryKey key = AppRegistry.SaveCurrUserSubKey(registryKeyName);
                if (key != null)
                {
                    // Index 0 is the newest entry, so it is written as "File0".
                    for (int i = 0; i < data.Count; i++)
                        key.SetValue("File" + i.ToString(), data[i]);
                    key.Close();
                }
            }
        }
    }
}
