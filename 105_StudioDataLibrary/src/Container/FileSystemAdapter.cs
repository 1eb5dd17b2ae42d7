using System.IO;
using Studio.Data.Library.Container.FileSystemVisitors;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Exceptions;

namespace Studio.Data.Library.Container
{
    /// <summary>
    /// Keeps the element folders on disk: each storage has a folder named after it beside its database
    /// file, and every element below lies in the folder of its parent under its own name.
    /// </summary>
    public class FileSystemAdapter
    {
        /// <summary>
        /// The folder of the storage's elements, beside its database file: "Site_ext" for a
        /// current-format file "Site.ext", just "Site" for an old-format one.
        /// </summary>
        public static string GetStorageDataFolderPath(DataStorage storage)
        {
            string name = Path.GetFileNameWithoutExtension(storage.Path);
            string extension = Path.GetExtension(storage.Path).Replace(".", "");
            if (extension.Equals(Studio.Settings.Properties.Settings.Default.FileExtenstionSystem, System.StringComparison.CurrentCultureIgnoreCase))
                name = string.Format("{0}_{1}", name, extension);
            return Path.Combine(Path.GetDirectoryName(storage.Path), name);
        }

        /// <summary>
        /// The path of the element on disk; an element outside a storage has none.
        /// </summary>
        public static string GetPath(IElement element)
        {
            DataStorage storage = element == null ? null : element.Storage as DataStorage;
            if (storage == null)
                throw new ConsistencyException("The element does not belong to a storage.");

            // FullName starts with the storage's name; the rest lies in the storage's folder.
            string fullName = element.FullName;
            int separator = fullName.IndexOf('\\');
            return separator < 0 ? GetStorageDataFolderPath(storage) : GetStorageDataFolderPath(storage) + fullName.Substring(separator);
        }

        public bool Exists(IElement element)
        {
            ExistsVistor visitor = new ExistsVistor();
            element.Accept(visitor);
            return visitor.Exists;
        }

        public void Create(IElement element)
        {
            element.Accept(new CreateVisitor());
        }

        public void Delete(IElement element)
        {
            element.Accept(new DeleteVisitor());
        }

        /// <summary>
        /// Copies the file or folder of source, found under parent, to the place of element.
        /// </summary>
        public void Copy(IElement element, IElement parent, IElement source)
        {
            string sourcePath = Path.Combine(GetPath(parent), source.Name);
            string targetPath = GetPath(element);
            if (Directory.Exists(sourcePath))
            {
                CopyDirectory(sourcePath, targetPath);
            }
            else if (System.IO.File.Exists(sourcePath))
            {
                System.IO.File.Copy(sourcePath, targetPath, true);
            }
        }

        private static void CopyDirectory(string sourcePath, string targetPath)
        {
            Directory.CreateDirectory(targetPath);
            foreach (string file in Directory.GetFiles(sourcePath))
            {
                System.IO.File.Copy(file, Path.Combine(targetPath, Path.GetFileName(file)), true);
            }
            foreach (string folder in Directory.GetDirectories(sourcePath))
            {
                CopyDirectory(folder, Path.Combine(targetPath, Path.GetFileName(folder)));
            }
        }

        /// <summary>
        /// Copies a storage database file (such as the empty template) to the storage's path.
        /// </summary>
        public void CopyStorage(string sourcePath, DataStorage storage)
        {
            System.IO.File.Copy(sourcePath, storage.Path, true);
        }

        /// <summary>
        /// Stamps the storage database file with the current time as its creation and write time.
        /// </summary>
        public static void MarkStorageWithCurrentDateTime(DataStorage storage)
        {
            System.DateTime now = System.DateTime.Now;
            System.IO.File.SetCreationTime(storage.Path, now);
            System.IO.File.SetLastWriteTime(storage.Path, now);
        }

        public void Rename(IElement element, string newName)
        {
            RenameVisitor visitor = new RenameVisitor();
            visitor.NewName = newName;
            element.Accept(visitor);
        }
    }
}
