/*
 * Brings the description files in the local data folder up to date from a source that is either a
 * folder or an FTP, HTTP or HTTPS server. Update reads the source index and the local index as
 * name-to-value dictionaries. It then copies each entry that is missing locally, or whose local
 * value sorts before the source value, using CopyFromRemoteServer or CopyFromLocalFolder depending
 * on the source type. The in-flight WebRequest and the web client are kept in fields under
 * lock(this), so Abort can cancel them from another thread, and both are cleared when each
 * operation ends. Login failures propagate as UserCannotLogInException, while most other errors
 * are only logged.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using Melrovex.Common;
using Melrovex.DescriptionReader;
using Melrovex.Globalization;
using TORVATRA.Driver.ServiceSharedClasses;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.Properties;
using TORVATRA.Logger;


namespace TORVATRA.Driver.Common
{
    public class Description
    {
        /// <summary>
        /// rootPath is a folder path for local sources or a URL for FTP/HTTP(S) sources; both it
        /// and the source type are fixed for the lifetime of the instance.
        /// </summary>
        public Description(string rootPath, SourceTypeEnum sourceType)
        {
            mRootPath = rootPath;
            mSourceType = sourceType;
        }

        public void Update()
        {
            // The source index is read first; a null result makes the whole copy phase below be
            // skipped.
            Dictionary<string, string> remoteDescriptions = GetRemoteDictionaryIndex(mRootPath);

            // DescriptionService.LastErrors is checked right after the local read. Each problem is
            // logged with its key: read errors and empty-folder errors as wrong data, missing
            // files as unreadable.
            Dictionary<string, string> localDescriptions = DescriptionService.GetLocalDescriptions(Melrovex.Common.Environment.GetFolderPath(MelrovexFolder.Data));
            if (DescriptionService.LastErrors != null && DescriptionService.LastErrors.Count > 0)
            {
                foreach (var error in DescriptionService.LastErrors)
                {
                    if (error.Value == DescriptionReaderErrorType.FolderIsEmpty ||
                        error.Value == DescriptionReaderErrorType.ReadError)
                    {
                        TORVATRALog.Error($"{error.Key}: {LanguageResources.GetString("DescriptionFileContainsWrongData")}");
                    }
                    else if (error.Value == DescriptionReaderErrorType.FileNotExist)
                    {
                        TORVATRALog.Error($"{LanguageResources.GetString("ApplicationUnableReadFile")}: {error.Key}");
                    }
                }
            }

            // Both indexes must exist; if either is null, nothing is copied or deleted in this
            // run.
            if (remoteDescriptions != null && localDescriptions != null)
            {
                lock (this)
                {
                    // The field is reset under the lock before a new client is made, so Abort sees
                    // either null or the client that belongs to this run.
                    mWebClient = null;
                }
                try
                {
                    // Only remote sources get a client; for folder sources it stays null and
                    // CopyFromLocalFolder does not use it.
                    if (mSourceType == SourceTypeEnum.Ftp || mSourceType == SourceTypeEnum.Http || mSourceType == SourceTypeEnum.Https)
                    {
                        lock (this)
                        {
                            mWebClient = TORVATRAAuth.GetTrustClient();
                        }
                    }

                    foreach (var remoteDescription in remoteDescriptions)
                    {
                        // Values are compared with String.CompareTo. For example, local "1.2"
                        // against remote "1.3" gives a negative result and the file is copied;
                        // equal or later-sorting local values are left alone.
                        if (!localDescriptions.ContainsKey(remoteDescription.Key) ||
                            (localDescriptions[remoteDescription.Key].CompareTo(remoteDescription.Value) < 0))
                        {
                            // An empty key would combine to the folder itself rather than to a
                            // file, so it is skipped.
                            if (string.IsNullOrEmpty(remoteDescription.Key))
                            {
                                continue;
                            }
                            switch (mSourceType)
                            {
                                case SourceTypeEnum.Ftp:
                                case SourceTypeEnum.Http:
                                case SourceTypeEnum.Https:
                                    CopyFromRemoteServer(remoteDescription.Key, mWebClient);
                                    break;
                                default:
                                    CopyFromLocalFolder(remoteDescription.Key);
                                    break;
                            }
                            
                        }
                    }
                }
                catch (UserCannotLogInException)
                {
                    // Login failures leave Update for the caller. Any other exception is logged
                    // and ends the loop, so the remaining entries are not copied in this run.
                    throw;
                }
                catch (Exception e)
                {
                    TORVATRALog.Debug(e.ToString());
                }
                finally
                {
                    // The null check is repeated inside the lock because Abort may touch the same
                    // field concurrently; the client is disposed and cleared once.
                    if (mWebClient != null)
                    {
                        lock (this)
                        {
                            if (mWebClient != null)
                            {
                                mWebClient.Dispose();
                                mWebClient = null;
                            }
                        }

                    }
                }
            }
        }


        /// <summary>
        /// Copies one file from &lt;root&gt;/&lt;IndexPath&gt;/&lt;fileName&gt; to &lt;data
        /// folder&gt;/&lt;fileName&gt;. Both resolved paths must pass IsInsideFolder; for example,
        /// a name such as "..\x.xml" resolves outside, and the file is logged and skipped.
        /// Exceptions are logged, not rethrown, so one failed file does not stop Update.
        /// </summary>
        private void CopyFromLocalFolder(string fileName)
        {
            string pathLocalIndex = Path.Combine(mRootPath, Commons.IndexPath);
            pathLocalIndex = Path.Combine(pathLocalIndex, fileName);

            string dataFolder = Melrovex.Common.Environment.GetFolderPath(MelrovexFolder.Data);
            string filePathData = Path.Combine(dataFolder, fileName);

            try
            {
                if (!IsInsideFolder(dataFolder, filePathData) ||
                    !IsInsideFolder(Path.Combine(mRootPath, Commons.IndexPath), pathLocalIndex))
                {
                    TORVATRALog.Debug($"Description file name '{fileName}' does not resolve to a path inside the description folders.");
                    return;
                }

                // Users group permissions are adjusted on the existing target and on the source
                // before either is deleted or read.
                if (File.Exists(filePathData))
                {
                    DirectoryPermissionTool.AddUsersGroupPermissions(filePathData, false);
                }
                if (File.Exists(pathLocalIndex))
                {
                    DirectoryPermissionTool.AddUsersGroupPermissions(pathLocalIndex, false);
                }

                // File.Copy without an overwrite flag throws when the target exists, so the old
                // copy is deleted first.
                if (File.Exists(filePathData))
                {
                    File.Delete(filePathData);
                }

                if (File.Exists(pathLocalIndex))
                {
                    File.Copy(pathLocalIndex, filePathData);
                }
            }
            catch (Exception e)
            {
                TORVATRALog.Debug(e.ToString());
            }
        }

        /// <summary>
        /// Downloads one file from &lt;root URL&gt;/&lt;IndexPath&gt;/&lt;fileName&gt; into the
        /// data folder, replacing any existing copy. A null request or a null response ends the
        /// method without writing anything. Unlike CopyFromLocalFolder, it lets WebExceptions and
        /// login failures escape to Update.
        /// </summary>
        private void CopyFromRemoteServer(string fileName, TORVATRAWebClient client)
        {
            Stream stream = null;
            WebResponse response = null;
            string filePathData = String.Empty;

            try
            {
                string dataFolder = Melrovex.Common.Environment.GetFolderPath(MelrovexFolder.Data);
                // Only the data-folder target is checked here, because the source is a URL rather
                // than a local path.
                if (!IsInsideFolder(dataFolder, Path.Combine(dataFolder, fileName)))
                {
                    TORVATRALog.Debug($"Description file name '{fileName}' does not resolve to a path inside the data folder.");
                    return;
                }

                UriBuilder webaddr = new UriBuilder(mRootPath);
                webaddr.Path = Path.Combine(webaddr.Path, Commons.IndexPath);

                webaddr.Path = Path.Combine(webaddr.Path, fileName);

                lock (this)
                {
                    // Stored under the lock so that Abort can cancel this request while
                    // GetWebResponse is waiting.
                    mWebRequest = FtpHttpStream.GetWebRequest(webaddr.Uri);
                }

                if (mWebRequest == null)
                {
                    return;
                }

                response = FtpHttpStream.GetWebResponse(mWebRequest);
                if (response == null)
                {
                    return;
                }

                if (response != null)
                {
                    stream = response.GetResponseStream();
                }

                // The file content comes from the client passed in by Update, not from the
                // response stream opened above.
                byte[] buffer = client.DownloadDataFromServer(webaddr.Uri);
                // create file
                filePathData = Path.Combine(Melrovex.Common.Environment.GetFolderPath(MelrovexFolder.Data), fileName);

                if (File.Exists(filePathData))
                {
                    DirectoryPermissionTool.AddUsersGroupPermissions(filePathData, false);
                    // The read-only flag is cleared because File.Delete throws
                    // UnauthorizedAccessException for read-only files.
                    var file = new FileInfo(filePathData);
                    file.IsReadOnly = false;
                    File.Delete(filePathData);
                }

                // The stream variable is reused for the new file, so the finally block closes the
                // file stream.
                stream = File.Create(filePathData);
                stream.Write(buffer, 0, buffer.Length);
            }
            catch (WebException exc)
            {
                // If HandleWebException returns true, the method calls itself with the same
                // arguments and makes a fresh request. Otherwise a login failure becomes
                // UserCannotLogInException, and any other WebException is rethrown, which ends
                // Update's copy loop.
                if (FtpHttpStream.HandleWebException(exc, Path.Combine(mRootPath, fileName)))
				{
					CopyFromRemoteServer(fileName, client);
				}
                else if (FtpHttpStream.UserCannotLogin(exc))
                {
                    throw new UserCannotLogInException();
                }
                else
                { 
                    throw;
                }
            }
            catch (Exception e)
            {
                TORVATRALog.Debug(e.ToString());
            }
            finally
            {
                if (stream != null)
                {
                    stream.Close();
                }
                if (response != null)
                {
                    response.Close();
                }
                // Permissions are set again on the target whenever the file exists, including
                // after a write that failed part way.
                if (!string.IsNullOrEmpty(filePathData) & File.Exists(filePathData))
                {
                    DirectoryPermissionTool.AddUsersGroupPermissions(filePathData, false);
                }
                // mWebRequest is cleared on every exit path, so Abort does not act on a finished
                // request.
                NullWebRequest();
            }
        }

        /// <summary>
        /// Returns the source index as a name-to-value dictionary, or null. Remote sources download
        /// and parse &lt;root&gt;/&lt;IndexPath&gt;/&lt;DescriptionIndexFile&gt;; local sources
        /// read the folder &lt;root&gt;/&lt;IndexPath&gt;. It returns null when the request,
        /// response or stream is null, when a WebException is neither retried nor a login failure,
        /// or on any other exception.
        /// </summary>
        private Dictionary<string, string> GetRemoteDictionaryIndex(string rootPath)
        {
            Stream stream = null;
            WebResponse response = null;
            string url = rootPath;
			try
            {
                switch (mSourceType)
                {
                    case SourceTypeEnum.Http:
					case SourceTypeEnum.Https:
                    case SourceTypeEnum.Ftp:
                        UriBuilder webaddr = new UriBuilder(rootPath);
                        webaddr.Path = Path.Combine(webaddr.Path, Commons.IndexPath);
                        webaddr.Path = Path.Combine(webaddr.Path, Settings.Default.DescriptionIndexFile);
                        // url becomes the index file path, so HandleWebException can name that
                        // file if it is not found.
                        url = webaddr.Path;

                        lock (this)
                        {
                            mWebRequest = FtpHttpStream.GetWebRequest(webaddr.Uri);
                        }

                        if (mWebRequest == null)
                        {
                            return null;
                        }
                        response = FtpHttpStream.GetWebResponse(mWebRequest);
                        if (response == null)
                        {
                            return null;
                        }
                            
                        stream = response.GetResponseStream();
                        if (stream != null)
                        {
                            // Parser errors are logged against the index URL path rather than the
                            // error key, since they all come from one stream.
                            var remoteResult = Melrovex.DescriptionReader.DescriptionService.GetRemoteDescriptions(stream);
							if (Melrovex.DescriptionReader.DescriptionService.LastErrors != null && Melrovex.DescriptionReader.DescriptionService.LastErrors.Count > 0)
						    {
				                foreach (var error in Melrovex.DescriptionReader.DescriptionService.LastErrors)
							    {
				                    if (error.Value == Melrovex.DescriptionReader.DescriptionReaderErrorType.FolderIsEmpty ||
				                        error.Value == Melrovex.DescriptionReader.DescriptionReaderErrorType.ReadError)
				                    {
				                    TORVATRA.Logger.TORVATRALog.Error($"{webaddr.Path}: {Melrovex.Globalization.LanguageResources.GetString("DescriptionFileContainsWrongData")}");
				                    }
				                    else if (error.Value == Melrovex.DescriptionReader.DescriptionReaderErrorType.FileNotExist)
				                    {
				                        TORVATRA.Logger.TORVATRALog.Error($"{Melrovex.Globalization.LanguageResources.GetString("ApplicationUnableReadFile")}: {webaddr.Path}");
				                    }
							    }
						    }
						    return remoteResult;
                        }
                        // Reached only when the response has no stream; control falls through to
                        // the final return null.
                        break;
                    default:
							    var result = Melrovex.DescriptionReader.DescriptionService.GetLocalDescriptions(Path.Combine(rootPath, Commons.IndexPath));
							    if (Melrovex.DescriptionReader.DescriptionService.LastErrors != null && Melrovex.DescriptionReader.DescriptionService.LastErrors.Count > 0)
						    {
				                foreach (var error in Melrovex.DescriptionReader.DescriptionService.LastErrors)
							    {
				                    if (error.Value == Melrovex.DescriptionReader.DescriptionReaderErrorType.FolderIsEmpty ||
				                        error.Value == Melrovex.DescriptionReader.DescriptionReaderErrorType.ReadError)
				                    {
				                    TORVATRA.Logger.TORVATRALog.Error($"{error.Key}: {Melrovex.Globalization.LanguageResources.GetString("DescriptionFileContainsWrongData")}");
				                    }
				                    else if (error.Value == Melrovex.DescriptionReader.DescriptionReaderErrorType.FileNotExist)
				                    {
				                        TORVATRA.Logger.TORVATRALog.Error($"{Melrovex.Globalization.LanguageResources.GetString("ApplicationUnableReadFile")}: {error.Key}");
				                    }
							    }
						    }
						    return result;
                }
            }
			catch (WebException exc)
            {
                if (FtpHttpStream.HandleWebException(exc, url))
				{
					// A retry repeats the whole method recursively, including a new lock-protected
					// mWebRequest.
					return GetRemoteDictionaryIndex(rootPath);
				}
                // A WebException that is neither retried nor a login failure is swallowed here,
                // and the method returns null.
                if (FtpHttpStream.UserCannotLogin(exc))
                {
                    throw new UserCannotLogInException();
                }
            }
            catch (Exception e)
            {
                TORVATRALog.Debug(e.ToString());
            }
            finally
            {
                if (stream != null)
                {
                    stream.Close();
                }
                if (response != null)
                {
                    response.Close();
                }
                NullWebRequest();
            }

            return null;
        }

        /// <summary>
        /// Returns true when path, after full resolution, lies under baseFolder. A trailing
        /// separator is added so that "C:\Data" does not accept "C:\DataOld\a.xml". Example: base
        /// "C:\Data" and path "C:\Data\..\a.xml" resolve to "C:\Data\" and "C:\a.xml", giving
        /// false. The comparison ignores case, and an empty base means the current directory.
        /// </summary>
        private static bool IsInsideFolder(string baseFolder, string path)
        {
            string fullBase = Path.GetFullPath(string.IsNullOrEmpty(baseFolder) ? "." : baseFolder);
            if (!fullBase.EndsWith(Path.DirectorySeparatorChar.ToString()))
            {
                fullBase += Path.DirectorySeparatorChar;
            }
            string fullPath = Path.GetFullPath(path);
            return fullPath.StartsWith(fullBase, StringComparison.OrdinalIgnoreCase);
        }

        private void NullWebRequest()
        {
			// Double-checked clear: the unlocked test avoids taking the lock when there is nothing
			// to clear, and the second test runs under the lock Abort also uses.
			if (mWebRequest != null)
            {
				lock (this)
            	{
					if (mWebRequest != null)
					{
						mWebRequest = null;
					}
				}
            }
        }

        /// <summary>
        /// May be called from another thread while Update runs. It aborts the stored request, so a
        /// pending GetResponse fails with a WebException, and asks the client to cancel. The checks
        /// are repeated inside the lock because the fields can be cleared in between, and
        /// exceptions are only logged.
        /// </summary>
        public void Abort()
        {
            if (mWebRequest != null)
            {
                lock (this)
                {
                    try
                    {
                        if (mWebRequest != null)
                        {
                            mWebRequest.Abort();
                        }
                    }
                    catch (Exception e)
                    {
                        TORVATRALog.Debug(e.ToString());
                    }
                }
            }

            if (mWebClient != null)
            {
                lock (this)
                {
                    try
                    {
                        if (mWebClient != null)
                        {
                            mWebClient.CancelAsync();
                        }
                    }
                    catch (Exception e)
                    {
                        TORVATRALog.Debug(e.ToString());
                    }
                }
            }

        }

        #region Private members

        /// <summary>
        /// Chooses between the folder copy path and the FTP/HTTP(S) path in every method.
        /// </summary>
        private readonly SourceTypeEnum mSourceType;
        private readonly string mRootPath = string.Empty;

        /// <summary>
        /// Exists only during Update's copy phase; otherwise null.
        /// </summary>
        private TORVATRAWebClient mWebClient;
        /// <summary>
        /// The request currently in flight, shared with Abort; null between operations.
        /// </summary>
        private WebRequest mWebRequest;
        #endregion
    }
}
