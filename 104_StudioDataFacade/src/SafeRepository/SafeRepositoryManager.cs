using SR.Services.WebAPI.Contracts.Data;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;

namespace Studio.Data.Facade.SafeRepository
{
    /// <summary>
    /// Manager for Safe Repository features : authentication, document handling
    /// </summary>
    public class SafeRepositoryManager
    {
        /// <summary>
        /// Created on first access to Instance; the token and user details it holds are shared by
        /// every caller.
        /// </summary>
        private static SafeRepositoryManager instance;

        private string accessToken;

        private SR.ClientAPI.Core.SRClientDirect mClient;

        private SR.Services.WebAPI.Contracts.Data.UserResult mUserResult;

        /// <summary>
        /// Downloads go under the system temp folder in a fixed sub-path.
        /// </summary>
        private string tempDirPath = System.IO.Path.Combine(System.IO.Path.Combine(System.IO.Path.Combine(System.IO.Path.GetTempPath(), "Zallanex Electric"), "FennoZa S1 Studio"), "SR");

        private SafeRepositoryManager()
        {
            mClient = new SR.ClientAPI.Core.SRClientDirect();
        }

        /// <summary>
        /// Gets the singleton instance of the
        /// <see cref="SafeRepositoryManager"/>.
        /// </summary>
        public static SafeRepositoryManager Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new SafeRepositoryManager();
                }

                return instance;
            }
        }

        public string AccessToken
        {
            get { return accessToken; }
        }


        public string Username
        {
            get
            {
                if (mUserResult != null)
                    return string.Format("{0} {1}", mUserResult.FirstName, mUserResult.LastName);
                return string.Empty;
            }
        }

        public string UserFirstName 
        {
            get {
                if (mUserResult != null)
                    return mUserResult.FirstName;
                return string.Empty;
            } 
        }

        public string UserLastName
        {
            get
            {
                if (mUserResult != null)
                    return mUserResult.LastName;
                return string.Empty;
            }
        }

        public string UserLogin
        {
            get
            {
                if (mUserResult != null)
                    return mUserResult.Email;
                return string.Empty;
            }
        }

        public string SafeRepositoryWebApiUrl
        {
            get
            {
                string safeRepositoryWebApiUrl = string.Empty;
                try
                {
                    // Any failure reading the configuration yields an empty string rather than an
                    // exception.
                    safeRepositoryWebApiUrl = Framework.SR.Services.WebAPI.SafeRepositoryConfiguration.SafeRepositoryConfiguration.Configuration.SafeRepositoryWebApiUrl;
                }
                catch (Exception) { }
                return safeRepositoryWebApiUrl;
            }
        }

        public string SafeRepositoryIdmsURL
        {
            get
            {
                string safeRepositoryWebApiUrl = string.Empty;
                try
                {
                    safeRepositoryWebApiUrl = Framework.SR.Services.WebAPI.SafeRepositoryConfiguration.SafeRepositoryConfiguration.Configuration.SafeRepositoryIdmsURL;
                }
                catch (Exception) { }
                return safeRepositoryWebApiUrl;
            }
        }

        public string SafeRepositoryLoginMode
        {
            get
            {
                string safeRepositoryWebApiUrl = string.Empty;
                try
                {
                    safeRepositoryWebApiUrl = Framework.SR.Services.WebAPI.SafeRepositoryConfiguration.SafeRepositoryConfiguration.Configuration.SafeRepositoryLoginMode;
                }
                catch (Exception) { }
                return safeRepositoryWebApiUrl;
            }
        }

        public int SafeRepositoryRequestTimeout
        {
            get
            {
                int safeRepositoryRequestTimeout = 0;
                // 5 × 60 × 1000 = 300000 ms. This value is used when the configured timeout cannot
                // be read.
                safeRepositoryRequestTimeout = 5 * 60 * 1000;// default value in millisecond.
                try
                {
                    safeRepositoryRequestTimeout = Framework.SR.Services.WebAPI.SafeRepositoryConfiguration.SafeRepositoryConfiguration.Configuration.SafeRepositoryRequestTimeout;
                }
                catch (Exception) { }
                return safeRepositoryRequestTimeout;
            }
        }

        #region manage connection to Safe Repository

        /// <summary>
        /// Connect to Safe Repository with user informations to get a new access token.
        /// </summary>
        /// <param name="login">user login</param>
        /// <param name="password">user password</param>
        /// <returns>the access token</returns>
        public string Login(string login, string password)
        {
            try
            {
                // The token is stored before user details are fetched. If the user request fails,
                // the token remains set while mUserResult keeps its earlier value.
                accessToken = mClient.AuthController.Login(new UserLoginParameter() { Login = login, Password = password });
                mUserResult = mClient.UserController.Get();
            }
            catch (SR.Client.Contracts.Exceptions.ClientApiException caEx)
            {
                throw PrepareSRException(caEx);
            }
            return accessToken;
        }

        /// <summary>
        /// Exchange a Safe Repository query code for an access token.
        /// </summary>
        /// <param name="srQueryCode">query code</param>
        public string ProcessSRQueryCodeToToken(string srQueryCode)
        {
            // Client errors here are not wrapped, and user details are not loaded, so Username
            // stays as it was.
            accessToken = mClient.AuthController.Get(srQueryCode);
            return accessToken;
        }

        /// <summary>
        /// Connect to Safe Repository with an external token provided by the SSO mecanism and get an SR token.
        /// </summary>
        /// <param name="token">authentication token</param>
        public void LoginSSO(string token)
        {
            // The external token becomes the access token before the SSO call, so it stays set
            // even if that call throws.
            accessToken = token;
            try
            {
                mClient.LoginSso(token);
                mUserResult = mClient.UserController.Get();
            }
            catch (SR.Client.Contracts.Exceptions.ClientApiException caEx)
            {
                throw PrepareSRException(caEx);
            }
        }

        /// <summary>
        /// Check if the connection to Safe Repository still is available
        /// </summary>
        public bool CheckLogin()
        {
            bool loginStatus = false;
            try
            {
                // An empty token or a token the server reports as inactive both lead to false. The
                // throw only jumps to the catch.
                if (string.IsNullOrEmpty(accessToken) || !mClient.AuthController.IsTokenActive())
                    throw new Exception("User not logged in.");
                loginStatus = true;
            }
            catch (Exception) { }
            try
            {
                // User details are refreshed only while logged in. If this Get fails, the previous
                // details are kept.
                mUserResult = loginStatus ? mClient.UserController.Get() : null;
            }
            catch (Exception) { }
            return loginStatus;
        }

        /// <summary>
        /// Disconnect from Safe Repository
        /// </summary>
        public void Logout()
        {
            // Local state is cleared only after the server logout returns. If it throws, the token
            // and user details are kept.
            mClient.AuthController.Logout();
            mUserResult = null;
            accessToken = null;
        }
        #endregion

        #region Manage SR Files
        /// <summary>
        /// Get the list of all available files from Safe Repository
        /// </summary>
        /// <returns>the list of Safe Repository files</returns>
        public IEnumerable<SafeRepositoryFile> GetSafeRepositoryFilesList(string reference, string serial)
        {
            List<SafeRepositoryFile> files = new List<SafeRepositoryFile>();
            try
            {
                var sRFiles = mClient.DocumentController.ListSpecific(TrimAndEscapeUriParam(reference), TrimAndEscapeUriParam(serial), "en-GB");
                foreach (DocumentResult file in sRFiles)
                {
                    // Tags are fetched with a separate request per document, so listing n
                    // documents makes n + 1 calls.
                    files.Add((SafeRepositoryFile)new SafeRepositoryDownloadFile(file.Id,
                                                                                file.Name,
                                                                                mClient.DocumentController.Tags(file.Id),
                                                                                file.Version,
                                                                                file.Size,
                                                                                file.CreationDate,
                                                                                file.LastModificationDate,
                                                                                file.Extension,
                                                                                file.Type,
                                                                                file.Url));
                }
            }
            catch (SR.Client.Contracts.Exceptions.ClientApiException caEx)
            {
                throw PrepareSRException(caEx);
            }

            return files;
        }

        /// <summary>
        /// Download a list of files from Safe Repository, in a temporary directory.
        /// </summary>
        /// <param name="files">the list of files to download.</param>
        public HttpResponseMessage DownloadFiles(IEnumerable<SafeRepositoryFile> files)
        {
            // The temporary directory is created if missing so it exists before any download.
            if (!Directory.Exists(tempDirPath))
            {
                Directory.CreateDirectory(tempDirPath);
            }
            try
            {
                // The raw response is returned unread; the caller owns it and must dispose it.
                return mClient.DocumentController.DownloadDocuments(files.Select(file => { return file.Id; }));
            }
            catch (SR.Client.Contracts.Exceptions.ClientApiException caEx)
            {
                throw PrepareSRException(caEx);
            }
        }

        /// <summary>
        /// Send local file to Safe Repository. CAUTION : this method does NOT store ALL local file metadata : the file name is used as reference.
        /// </summary>
        /// <param name="reference">the product reference</param>
        /// <param name="serial">the product serial</param>
        /// <param name="file">the file informations from Safe Repository</param>
        public void SendFileToSafeRepository(string reference, string serial, SafeRepositoryUploadFile file)
        {
            try
            {
                // The file at file.Path is handed to the client before the Put or Post request is
                // made.
                this.mClient.Attachment.AddDocumentForUpload(file.Path);
                // An existing document (Id set) gets a new major version only when
                // IncrementMajorVersion is true. In every other case a new document is posted
                // under the product, and Tags must not be null there.
                if(!string.IsNullOrEmpty(file.Id) && file.IncrementMajorVersion)
                    this.mClient.DocumentController.Put(file.Id);
                else
                    this.mClient.DocumentController.Post(TrimAndEscapeUriParam(reference), TrimAndEscapeUriParam(serial), SR.Services.WebAPI.Contracts.Data.DocumentTarget.Product, file.Tags.ToArray());

            }
            catch (SR.Client.Contracts.Exceptions.ClientApiException caEx)
            {
                throw PrepareSRException(caEx);
            }
        }

        /// <summary>
        /// Remove a file from Safe Repoistory.
        /// </summary>
        /// <param name="file">the file to remove. This file must have an Id not null</param>
        public void RemoveFileFromSafeRepository(SafeRepositoryFile file)
        {
            try
            {
                mClient.DocumentController.Delete(file.Id);
            }
            catch (SR.Client.Contracts.Exceptions.ClientApiException caEx)
            {
                throw PrepareSRException(caEx);
            }
        }
        #endregion

        #region manage safe repository
        /// <summary>
        /// Check if a safe repository exists
        /// </summary>
        /// <param name="reference">the product reference</param>
        /// <param name="serial">the product serial</param>
        /// <returns></returns>
        public bool RepositoryExists(string reference, string serial)
        {       
            // A product counts as having a repository only when SwapInfo is non-null. Client
            // errors here propagate without being wrapped.
            return mClient.ProductController.Get(TrimAndEscapeUriParam(reference), TrimAndEscapeUriParam(serial), "en-GB").SwapInfo != null;
        }

        /// <summary>
        /// Create a safe repository for a given device
        /// </summary>
        /// <param name="reference">the product reference</param>
        /// <param name="serial">the product serial</param>
        public void CreateRepository(string reference, string serial)
        {
            try
            {
                mClient.SrController.Post(TrimAndEscapeUriParam(reference), TrimAndEscapeUriParam(serial));
            }
            catch (SR.Client.Contracts.Exceptions.ClientApiException caEx)
            {
                throw PrepareSRException(caEx);
            }
        }
        #endregion

        #region manage swap
        /// <summary>
        /// swap SR from the old Reference+Serial to the new one.
        /// </summary>
        /// <param name="oldReference">the old product reference</param>
        /// <param name="newReference">the new product reference</param>
        /// <param name="oldSerial">the old product serial</param>
        /// <param name="newSerial">the new product serial</param>
        public void SwapSafeRepository(string oldReference, string newReference, string oldSerial, string newSerial)
        {
            try
            {
                // The swap is stamped with local time, not UTC.
                mClient.ProductController.Swap(TrimAndEscapeUriParam(oldReference), TrimAndEscapeUriParam(oldSerial), TrimAndEscapeUriParam(newReference), TrimAndEscapeUriParam(newSerial), DateTime.Now);
            }
            catch (SR.Client.Contracts.Exceptions.ClientApiException caEx)
            {
                throw PrepareSRException(caEx);
            }
        }

        #endregion

        #region Private methods
        private SafeRepositoryException PrepareSRException(SR.Client.Contracts.Exceptions.ClientApiException caEx)
        {
            // Each ClientApiException is mapped by HTTP status to a specific
            // SafeRepositoryException type so callers can react per case.
            switch (caEx.StatusCode)
            {
                case HttpStatusCode.Unauthorized:
                    // CheckLogin catches every exception itself, so it cannot hide the
                    // Unauthorized error. It clears mUserResult when the token is no longer
                    // active, which makes Username and the other name properties return empty.
                    CheckLogin(); // Delogue in case of disconnected session
                    return new SafeRepositoryUnauthorizedException(caEx.Message);
                case HttpStatusCode.NotFound:
                    // The configuration is read here without the try/catch the URL properties use,
                    // so a failure to read it throws instead of building the exception.
                    return new SafeRepositoryNotFoundException(caEx.Message, Framework.SR.Services.WebAPI.SafeRepositoryConfiguration.SafeRepositoryConfiguration.Configuration.SafeRepositoryWebApiUrl);
                case HttpStatusCode.Forbidden:
                    return new SafeRepositoryForbiddenException(caEx.Message);
                // A status code of 0 carries no HTTP status from the server, so it is reported as
                // a connection failure rather than a general error.
                case 0:
                    return new SafeRepositoryConnectionException(caEx.Message);
                default:
                    return new SafeRepositoryException(caEx.Message);
            }
        }

        private string TrimAndEscapeUriParam(string uriParam)
        {
            // Both steps are needed: the value is trimmed and then escaped for use as a URI
            // segment, so " P 1 " becomes "P%201". A null value throws, and no caller in this
            // class wraps that.
            return Uri.EscapeDataString(uriParam.Trim());
        }
        #endregion
    }
}
