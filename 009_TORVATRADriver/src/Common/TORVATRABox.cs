/*
 * Wraps a Box admin client built from JWT app settings and offers blocking download, upload,
 * folder-creation and delete calls. Path-based methods resolve remote paths relative to the data
 * models repository through a new BoxPath each time, so no folder ids are cached between calls;
 * id-based methods skip that lookup. Every asynchronous SDK call is waited on with
 * GetAwaiter().GetResult(), which rethrows the original exception instead of an
 * AggregateException.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Box.V2;
using Box.V2.Config;
using Box.V2.JWTAuth;
using Box.V2.Models;
using TORVATRA.Driver.ServiceSharedClasses;

namespace TORVATRA.Driver.Common
{
    public class TORVATRABox
    {
        private BoxClient client;
        private OAuth2WithJWTData authObject;
        private BoxJWTAuth boxJWT;

        /// <summary>
        /// Requires TORVATRAAuth.AuthObject to be set and to be an OAuth2WithJWTData, whose Token
        /// holds the Box app configuration as JSON. The admin token is fetched right here, so
        /// constructing this object already contacts Box.
        /// </summary>
        public TORVATRABox()
        {
            if (TORVATRAAuth.AuthObject == null)
            {
                throw new TORVATRABoxException("Missing AuthObject object");
            }

            authObject = TORVATRAAuth.AuthObject as OAuth2WithJWTData;
            if (authObject == null)
            {
                throw new TORVATRABoxException("AuthObject object class is not supported");
            }

            // Read app settings from json string
            IBoxConfig config = null;
            config = BoxConfig.CreateFromJsonString(authObject.Token);
            boxJWT = new BoxJWTAuth(config);

            string adminToken = boxJWT.AdminToken();
            client = boxJWT.AdminClient(adminToken, null);
        }

        public BoxClient GetAdminClient()
        {
            return client;
        }

        public void DownloadFileToLocalPath(string remotePath, string localFilename)
        {
            BoxPath boxPath = new BoxPath(client);

            string fileId = boxPath.GetObjectId(remotePath);
            var stream = client.FilesManager.DownloadAsync(fileId).GetAwaiter().GetResult();

            // FileMode.Create replaces any existing local file.
            using (var fileStream = new FileStream(localFilename, FileMode.Create, FileAccess.Write))
            {
                stream.CopyTo(fileStream);
            }
        }

        /// <summary>
        /// remotePath names the parent folder and should end with a separator. Without one, its
        /// last segment is looked up as a file instead of a folder.
        /// </summary>
        public BoxFolder CreateFolder(string remotePath, string filename)
        {
            BoxPath boxPath = new BoxPath(client);

            string parentDirFolderID = boxPath.GetObjectId(remotePath);
            var folderParam = new BoxFolderRequest()
            {
                Name = filename,
                Parent = new BoxRequestEntity() { Id = parentDirFolderID, Type = BoxType.folder }
            };
            return client.FoldersManager.CreateAsync(folderParam).GetAwaiter().GetResult();
        }

        public BoxFolder CreateFolderInFolderWithId(string parentFolderId, string filename)
        {
            var folderParam = new BoxFolderRequest()
            {
                Name = filename,
                Parent = new BoxRequestEntity() { Id = parentFolderId, Type = BoxType.folder }
            };
            return client.FoldersManager.CreateAsync(folderParam).GetAwaiter().GetResult();
        }

        public BoxFile UploadFileInFolderWithId(string parentFolderId, string pathToFileToSend)
        {
            string filename = Path.GetFileName(pathToFileToSend);

            // The upload is awaited inside the using block because the stream must stay open until
            // the SDK has read it.
            using (var stream = new FileStream(pathToFileToSend, FileMode.Open, FileAccess.Read))
            {
                var fileParam = new BoxFileRequest()
                {
                    Name = filename,
                    Parent = new BoxRequestEntity() { Id = parentFolderId, Type = BoxType.folder }
                };
                var response = client.FilesManager.UploadAsync(fileParam, stream).GetAwaiter();
                return response.GetResult();
            }
        }

        public BoxFile UploadFile(string remotePath, string pathToFileToSend)
        {
            BoxPath boxPath = new BoxPath(client);

            // Same rule as CreateFolder: remotePath must end with a separator to be treated as the
            // target folder.
            string parentDirFolderID = boxPath.GetObjectId(remotePath);
            string filename = Path.GetFileName(pathToFileToSend);

            using (var stream = new FileStream(pathToFileToSend, FileMode.Open, FileAccess.Read))
            {
                var fileParam = new BoxFileRequest()
                {
                    Name = filename,
                    Parent = new BoxRequestEntity() { Id = parentDirFolderID, Type = BoxType.folder }
                };
                var response = client.FilesManager.UploadAsync(fileParam, stream).GetAwaiter();
                return response.GetResult();
            }
        }

        public bool DeleteFolder(string folderId)
        {
            // recursive: true deletes the folder together with everything inside it.
            return client.FoldersManager.DeleteAsync(folderId: folderId, recursive: true).GetAwaiter().GetResult();
        }

        public bool DeleteFile(string fileId)
        {
            return client.FilesManager.DeleteAsync(fileId: fileId).GetAwaiter().GetResult();
        }
    }
}
