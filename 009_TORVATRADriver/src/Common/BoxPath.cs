/*
 * Turns a path relative to the Data_Models_Repository folder, which sits directly under the Box
 * root folder, into the id of a Box file or folder. Each path segment is resolved with one name
 * search limited to the current parent, and the hits are then filtered to exact name and parent
 * matches. The repository folder id is looked up on first use and folder ids are cached by path,
 * so one instance reuses lookups across calls while a new instance starts over.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Box.V2;
using Box.V2.Models;
using TORVATRA.Driver.ServiceSharedClasses;
using Box.V2.Managers;

namespace TORVATRA.Driver.Common
{
    public class BoxPath
    {
        private const string FOLDER_TYPE = "folder";
        private const string FILE_TYPE = "file";
        private const string DATA_MODEL_REPOSITORY_FOLDER_NAME = "Data_Models_Repository";
        private const string ROOT_FOLDER_ID = "0";

        private BoxClient mBoxClient;
        private string mRootFolderId;

        /// <summary>
        /// Keys are paths that start with the repository folder name, for example
        /// Data_Models_Repository\models\v2, and map to the Box folder id.
        /// </summary>
        private Dictionary<string, string> FolderIdsCache = new Dictionary<string, string>();
        
        public BoxPath(BoxClient client)
        {
            mBoxClient = client;
        }
        
        /// <summary>
        /// A trailing separator marks a folder: "models\v2\" resolves to the folder v2, while
        /// "models\v2" is looked up as a file named v2 inside models.
        /// </summary>
        public string GetObjectId(string relativePath)
        {
            if (string.IsNullOrEmpty(mRootFolderId))
            {
                // Looked up lazily on the first call. A failed lookup throws and leaves the field
                // empty, so the next call tries again.
                mRootFolderId = GetDirId(ROOT_FOLDER_ID, DATA_MODEL_REPOSITORY_FOLDER_NAME);
            }

            string objectId = string.Empty;

            string fileName = Path.GetFileName(relativePath);
            if (string.IsNullOrEmpty(fileName))
            {
                // relativePath is dir path end with path separate char
                objectId = GetDirId(relativePath);
            }
            else
            {
                // For "models\v2\a.xml" this gives "models\v2", which is walked segment by
                // segment; the file is then searched for in that folder.
                string dirPath = Path.GetDirectoryName(relativePath);

                string dirId = GetDirId(dirPath);
                objectId = GetFileId(dirId, fileName);                
            }

            return objectId;
        }

        /// <summary>
        /// Searches by name within one parent folder, up to 30 results. Throws when no entry in
        /// the parent folder has exactly the requested name.
        /// </summary>
        private string GetFileId(string parentDirId, string fileName)
        {
            BoxSearchManager searchManager = mBoxClient.SearchManager;
            string query = fileName;

            // Blocks on the search. It is limited to the parent folder as ancestor, matches the
            // name field only, returns files only and takes at most 30 hits from offset 0.
            var result = searchManager.QueryAsync(query
                                                , null
                                                , null
                                                , null
                                                , null
                                                , null
                                                , null
                                                , null
                                                , null
                                                , null
                                                , new List<string>() { parentDirId }
                                                , new List<string>() { "name" }
                                                , FILE_TYPE
                                                , null
                                                , null
                                                , 30
                                                , 0
                                                , null
                                                , null
                                                , null).Result;

            // Throws when the search returns nothing at all. When it returns hits but none match
            // exactly, Single below throws InvalidOperationException instead.
            if (result.Entries.Count == 0)
            {
                throw new TORVATRABoxException("Could not find data models repository root folder!");
            }

            // Search matches names loosely, so only entries whose parent is the requested folder
            // and whose name matches exactly are kept.
            var filteredResult = result.Entries.Where(x => x.Parent.Id.Equals(parentDirId) && x.Name.Equals(fileName));

            // With several exact matches the first one is returned; with exactly one, Single
            // returns it.
            if (filteredResult.Count() > 1)
            {
                if (filteredResult.First().Name.Equals(fileName))
                {
                    return filteredResult.First().Id;
                }
                throw new TORVATRABoxException("Could not find the file!");
            }

            return filteredResult.Single().Id;
        }

        private string GetDirId(string parentDirId, string folderName)
        {
            BoxSearchManager searchManager = mBoxClient.SearchManager;

            string query = folderName;

            var result = searchManager.QueryAsync(query
                                                , null
                                                , null
                                                , null
                                                , null
                                                , null
                                                , null
                                                , null
                                                , null
                                                , null
                                                , new List<string>() { parentDirId }
                                                , new List<string>() { "name" }
                                                , FOLDER_TYPE
                                                , null
                                                , null
                                                , 30
                                                , 0
                                                , null
                                                , null
                                                , null).Result;

            if (result.Entries.Count == 0)
            {
                throw new TORVATRABoxException("Could not find data models repository root folder!");
            }

            IEnumerable<BoxItem> filteredResults;
            // Items directly in the Box root may come back with no parent, so a null parent counts
            // as the root here. Other folders need a matching parent id, which also keeps deeper
            // descendants out.
            if (parentDirId == ROOT_FOLDER_ID)
            {
                filteredResults = result.Entries.Where(x => (x.Parent == null || x.Parent.Id.Equals(ROOT_FOLDER_ID)) && x.Name.Equals(folderName));
            }
            else
            {
                filteredResults = result.Entries.Where(x => x.Parent.Id.Equals(parentDirId) && x.Name.Equals(folderName));
            }

            // Same selection as for files: the first of several exact matches, the single match,
            // or an exception when there is none.
            if (filteredResults.Count() > 1)
            {
                if (filteredResults.First().Name.Equals(folderName))
                {
                    return filteredResults.First().Id;
                }
                throw new TORVATRABoxException("Could not find the folder!");
            }

            return filteredResults.Single().Id;
        }

        private string GetDirId(string directoryPath)
        {
            // An empty or null path means the repository folder itself.
            if (string.IsNullOrEmpty(directoryPath))
            {
                return mRootFolderId;
            }

            // A trailing separator leaves an empty last segment. Path.Combine with an empty
            // segment returns the same path, which is already cached, so the folder id is
            // unchanged.
            string[] subDirs = directoryPath.Split(Path.DirectorySeparatorChar);

            string currentFolderId = mRootFolderId;
            string currentPath = DATA_MODEL_REPOSITORY_FOLDER_NAME;
            foreach (string folder in subDirs)
            {
                string subPath = Path.Combine(currentPath, folder);
                // Cache hits skip the search, and misses are searched under the current folder and
                // then stored. The ContainsKey check also keeps Add from ever meeting a duplicate
                // key.
                if (FolderIdsCache.ContainsKey(subPath))
                {
                    currentFolderId = FolderIdsCache[subPath];
                    currentPath = subPath;
                }
                else
                {
                    currentFolderId = GetDirId(currentFolderId, folder);
                    currentPath = subPath;
                    FolderIdsCache.Add(currentPath, currentFolderId);
                }
            }

            return currentFolderId;
        }
    }
}
