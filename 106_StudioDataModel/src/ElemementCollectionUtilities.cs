/*
 * Helpers that tell whether an element is a user data folder and whether a collection already
 * holds a file folder of a given type, searching inside device ports as well. IsUDFAndCanBeAdded
 * combines the two, returning false once such a folder exists.
 */
using Studio.Data.Model.Configuration;

namespace Studio.Data.Model
{
    public class ElemementCollectionUtilities
    {
        #region Public Methods
        /// <summary>
        /// Returns true if element is user data folder.
        /// </summary>
        public static bool IsUserDataFolder(IElement element)
        {
            if (element is DataFileFolder)
            {
                return (element as DataFileFolder).IsUserDataFolder;
            }

            return false;
        }

        /// <summary>
        /// Check if Fileolder with specific type exist in element collection.
        /// </summary>
        /// <param name="elementCollection"></param>
        /// <returns></returns>
        public static bool CheckIfFileFolderTypeExistInCollection(IElementCollection elementCollection, FileFolderEnum fileFolderEnum)
        {
            // Ports are searched recursively through their own Elements; a match inside a port
            // returns true, otherwise the loop moves on, since a port is not also tested as a
            // folder.
            foreach (IElement element in elementCollection)
            {
                DataDevicePort port = element as DataDevicePort;

                if (port != null)
                {
                    if (CheckIfFileFolderTypeExistInCollection(port.Elements, fileFolderEnum))
                    {
                        return true;
                    }

                    continue;
                }

                DataFileFolder fileFolder = element as DataFileFolder;
                
                if (fileFolder != null)
                {
                    // Matching compares the numeric FolderTypeId with the enum's value.
                    if (fileFolder.FolderTypeId == (int)fileFolderEnum)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        public static bool IsUDFAndCanBeAdded(IElementCollection collection, IElement element)
        {
            // True only when the element is a user data folder and no folder of type
            // UserDataFolder exists yet. The existing folders are checked by type id, not by the
            // IsUserDataFolder flag.
            return IsUserDataFolder(element) && !CheckIfFileFolderTypeExistInCollection(collection, FileFolderEnum.UserDataFolder);
        }
        
        #endregion
    }
}
