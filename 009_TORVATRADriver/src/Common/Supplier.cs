/*
 * Maps file paths to a supplier name by looking for a supplier's folder name in them, using a
 * fixed static list of two suppliers. Paths with no match are treated as Legacy. The class can
 * also test whether a file sits directly in a supplier folder and remove that folder from a path.
 */
using System.Collections.Generic;
using System.IO;

namespace TORVATRA.Driver.Common
{
    public class Supplier
    {
        internal string Name { get; private set; }
        internal string Folder { get; private set; }

        internal Supplier()
        {
            Name = null;
            Folder = null;
        }

        internal Supplier(string name, string folder)
        {
            Name = name;
            Folder = folder;
        }

        internal static string GetSupplierName(FileInfo file, string rootDirectory)
        {
            // Replace removes every case-sensitive occurrence of rootDirectory, not only a leading
            // one.
            string relativePathToFile = file.FullName.Replace(rootDirectory, string.Empty);
            return GetSupplierNameFromRelativeFilePath(relativePathToFile);
        }

        internal static string GetSupplierNameFromRelativeFilePath(string relativePathToFile)
        {
            foreach (Supplier supplier in supplierList)
            {
                // This is a substring test, so the folder name can match anywhere in the path; the
                // first supplier in the list wins.
                if (relativePathToFile.Contains(supplier.Folder))
                {
                    return supplier.Name;
                }
            }
            // if no particular supplier "Legacy" is default brand
            return "Legacy";
        }

        internal static bool IsInBrandDirectory(FileInfo file)
        {
            foreach (Supplier supplier in supplierList)
            {
                // Only the file's immediate parent folder name is compared, exactly, so files in
                // deeper subfolders of a supplier folder give false.
                if (file.Directory.Name.Equals(supplier.Folder))
                {
                    return true;
                }
            }

            return false;
        }

        internal static string RemoveBrandDirecory(string path)
        {
            foreach (Supplier supplier in supplierList)
            {
                if (path.Contains(supplier.Folder))
                {
                    // Removes the folder together with the separator before it; for example,
                    // root\Brand\file.xml becomes root\file.xml. If the folder name appears
                    // without a preceding separator, the path is returned unchanged and no later
                    // supplier is tried.
                    path = path.Replace(Path.DirectorySeparatorChar + supplier.Folder, string.Empty);
                    break;
                }
            }

            return path;
        }

        /// <summary>
        /// Each entry uses the same text for its name and its folder.
        /// </summary>
        private static List<Supplier> supplierList = new List<Supplier>()
        {
            new Supplier("Galrotec Grid", "Galrotec Grid"),
            new Supplier("Zallanex Electric", "Zallanex Electric")
        };
    }
}
