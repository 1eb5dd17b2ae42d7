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
        /// The folder of the storage's elements, beside its database file.
        /// </summary>
        public static string GetStorageDataFolderPath(DataStorage storage)
        {
            return Path.Combine(Path.GetDirectoryName(storage.Path), storage.Name);
        }

        /// <summary>
        /// The path of the element on disk; an element outside a storage has none.
        /// </summary>
        public static string GetPath(IElement element)
        {
            DataStorage storage = element == null ? null : element.Storage as DataStorage;
            if (storage == null)
                throw new ConsistencyException("The element does not belong to a storage.");

            // FullName starts with the storage's name, which is also the name of its folder.
            return Path.Combine(Path.GetDirectoryName(storage.Path), element.FullName);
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

        public void Rename(IElement element, string newName)
        {
            RenameVisitor visitor = new RenameVisitor();
            visitor.NewName = newName;
            element.Accept(visitor);
        }
    }
}
