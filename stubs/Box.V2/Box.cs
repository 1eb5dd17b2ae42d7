// Stand-in for Box.V2, the Box cloud storage client (not served here). Only the members the data-model
// driver calls. There is no Box cloud to sign in to: requesting a token always fails, so a Box source
// reports that it cannot be reached.
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading.Tasks;
using Box.V2.Config;
using Box.V2.Managers;
using Box.V2.Models;

namespace Box.V2
{
    public class BoxClient
    {
        internal BoxClient()
        {
        }

        public BoxSearchManager SearchManager { get; } = new BoxSearchManager();

        public BoxFilesManager FilesManager { get; } = new BoxFilesManager();

        public BoxFoldersManager FoldersManager { get; } = new BoxFoldersManager();
    }
}

namespace Box.V2.Config
{
    public interface IBoxConfig
    {
        string JsonSettings { get; }
    }

    public class BoxConfig : IBoxConfig
    {
        private BoxConfig(string jsonSettings)
        {
            JsonSettings = jsonSettings;
        }

        public string JsonSettings { get; private set; }

        public static IBoxConfig CreateFromJsonString(string jsonSettings)
        {
            if (string.IsNullOrEmpty(jsonSettings))
            {
                throw new ArgumentNullException(nameof(jsonSettings));
            }
            return new BoxConfig(jsonSettings);
        }
    }
}

namespace Box.V2.JWTAuth
{
    public class BoxJWTAuth
    {
        public BoxJWTAuth(IBoxConfig config)
        {
        }

        public string AdminToken()
        {
            throw new InvalidOperationException("The Box cloud cannot be reached from here");
        }

        public BoxClient AdminClient(string adminToken, string asUser)
        {
            return new BoxClient();
        }
    }
}

namespace Box.V2.Managers
{
    public class BoxSearchManager
    {
        public Task<BoxCollection<BoxItem>> QueryAsync(string keyword, string scope, IEnumerable<string> fileExtensions, DateTime? createdAtRangeFromDate,
            DateTime? createdAtRangeToDate, DateTime? updatedAtRangeFromDate, DateTime? updatedAtRangeToDate, long? sizeRangeLowerBoundBytes,
            long? sizeRangeUpperBoundBytes, IEnumerable<string> ownerUserIds, IEnumerable<string> ancestorFolderIds, IEnumerable<string> contentTypes,
            string type, string trashContent, List<string> mdFilters, int limit, int offset, List<string> fields, string sort, string direction)
        {
            throw new InvalidOperationException("The Box cloud cannot be reached from here");
        }
    }

    public class BoxFilesManager
    {
        public Task<Stream> DownloadAsync(string id)
        {
            throw new InvalidOperationException("The Box cloud cannot be reached from here");
        }

        public Task<BoxFile> UploadAsync(BoxFileRequest fileRequest, Stream stream)
        {
            throw new InvalidOperationException("The Box cloud cannot be reached from here");
        }

        public Task<bool> DeleteAsync(string fileId)
        {
            throw new InvalidOperationException("The Box cloud cannot be reached from here");
        }
    }

    public class BoxFoldersManager
    {
        public Task<BoxFolder> CreateAsync(BoxFolderRequest folderRequest)
        {
            throw new InvalidOperationException("The Box cloud cannot be reached from here");
        }

        public Task<bool> DeleteAsync(string folderId, bool recursive)
        {
            throw new InvalidOperationException("The Box cloud cannot be reached from here");
        }
    }
}

namespace Box.V2.Models
{
    public enum BoxType
    {
        file,
        folder
    }

    public class BoxItem
    {
        public string Id { get; set; }

        public string Name { get; set; }

        public BoxFolder Parent { get; set; }
    }

    public class BoxFolder : BoxItem
    {
    }

    public class BoxFile : BoxItem
    {
    }

    public class BoxCollection<T>
    {
        public List<T> Entries { get; set; } = new List<T>();
    }

    public class BoxRequestEntity
    {
        public string Id { get; set; }

        public BoxType Type { get; set; }
    }

    public class BoxFolderRequest
    {
        public string Name { get; set; }

        public BoxRequestEntity Parent { get; set; }
    }

    public class BoxFileRequest
    {
        public string Name { get; set; }

        public BoxRequestEntity Parent { get; set; }
    }
}
