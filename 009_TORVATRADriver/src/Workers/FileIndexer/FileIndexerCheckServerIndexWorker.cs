/*
 * Checks that every model file a server index expects really exists on an HTTP, HTTPS or FTP
 * server, and runs as a cancellable background operation. OnDoWork asks
 * FindInconsistenciesWithIndex for the missing list. That method turns the index URL into a root
 * URL and has getListOfExpectedFiles run the folder-driver strategies to learn each device type's
 * model files. addFileToCheck then groups those files by directory. The grouped map goes either to
 * the FTP path, which lists each directory once, or to the HTTP path, which sends one HEAD request
 * per file.
 */
using TORVATRA.Driver.Workers.Interface;
using Melrovex.Globalization;
using TORVATRA.Driver.Exceptions;
using System.IO.Compression;

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Net;
using System.Linq;
using TORVATRA.Driver.Common;

namespace TORVATRA.Driver.Workers.FileIndexer
{
    public class FileIndexerCheckServerIndexWorker : BackgroundOperation
    {
        private string mProtocol;
        private string mUrlToValidate;
        /// <summary>
        /// Full URLs of expected files that were not found, each built as directory + "/" + name.
        /// It stays null until the work runs, and also when the check is cancelled or cannot run.
        /// </summary>
        private ICollection<string> mMissingFilesList;

        public ICollection<string> MissingFilesList
        {
            get { return mMissingFilesList; }
        }

        public FileIndexerCheckServerIndexWorker(string protocol, string urlToValidate)
        {
            mProtocol = protocol;
            mUrlToValidate = urlToValidate;
            this.WorkerSupportsCancellation = true;
        }

        /// <summary>
        /// Result is true whenever a list came back, even an empty one meaning nothing is missing.
        /// It is false for cancellation, an unsupported source type or a failed expected-file
        /// listing. base.OnDoWork sits in finally, so it is reached even when the lookup throws.
        /// </summary>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                this.mMissingFilesList = FindInconsistenciesWithIndex(mProtocol, mUrlToValidate);
                if (this.mMissingFilesList == null)
                {
                    e.Result = false;
                }
                else
                {
                    e.Result = true;
                }
            }
            finally
            {
                base.OnDoWork(e);
            }
        }

        /// <summary>
        /// Returns the missing-file URLs. It returns null on cancellation or when the source type
        /// is neither HTTP(S) nor FTP.
        /// </summary>
        private ICollection<string> FindInconsistenciesWithIndex(string protocol, string urlToValidate)
        {
            SourceTypeEnum sourceType = Pathing.GetSourceType(urlToValidate);

            string serviceProtocol = protocol.ToLower();
            string rootPath = urlToValidate;
            // Strips a trailing index file name and then a trailing Index folder, so the root is
            // the folder that holds Index. For example, "srv/models/Index/index.xml" becomes
            // "srv/models/Index" and then "srv/models".
            if (rootPath.EndsWith("index.xml")) { rootPath = Path.GetDirectoryName(rootPath); }
            if (rootPath.EndsWith("Index")) { rootPath = Path.GetDirectoryName(rootPath); }
            rootPath = rootPath.Replace("\\", "/");
            rootPath = serviceProtocol + "://" + rootPath;

            if (CancellationPending) { return null; }

            ICollection<string> filesList;
            Dictionary<string, ICollection<string>> directoriesToCheck = getListOfExpectedFiles(rootPath, sourceType);
            if (CancellationPending) { return null; }
            // getListOfExpectedFiles returns null only when it saw a cancellation between its
            // steps.
            if (directoriesToCheck == null) { return null; }
            if (sourceType == SourceTypeEnum.Http || sourceType == SourceTypeEnum.Https)
            {
                /* Browse files in http server. */
                filesList = findMissingFilesViaHTTP(directoriesToCheck);
                return filesList;
            }
            else if (sourceType == SourceTypeEnum.Ftp)
            {
                /* Browse files in ftp server. */
                filesList = findMissingFilesViaFTP(directoriesToCheck);
                return filesList;
            }
            return null;
        }

        /// <summary>
        /// Builds a map from each directory URL to the file names it must contain. The common
        /// strategy lists the device types, and the Courier and IEC870-5-103 strategies fill in
        /// their details and version lists. The Modbus strategy then adds its details. Returns null
        /// if cancelled between steps.
        /// </summary>
        private Dictionary<string, ICollection<string>> getListOfExpectedFiles(string rootPath, SourceTypeEnum sourceType)
        {
            Dictionary<string, ICollection<string>> directoriesToCheck = new Dictionary<string, ICollection<string>>();

            // The strategies report progress and poll cancellation on this separate owner, not on
            // this worker. Cancelling this worker is therefore seen only at the checks between
            // steps here.
            Workers.Interface.BackgroundOperation dummyOwner = new Workers.Interface.BackgroundOperation();

            Workers.Interface.Context.ListContext listContext = Workers.Interface.Context.ListContext.Instance();
            // The shared ListContext gets a fresh list, so elements from an earlier listing are
            // not carried into this one.
            listContext.ContextList = new List<TORVATRA.Driver.Interface.IElement>();
            listContext.Strategy = new Workers.FolderDriver.Strategy.FolderDriverCommonStrategy(sourceType, rootPath, string.Empty, dummyOwner);
            listContext.List();
            if (CancellationPending) { return null; }

            // Retrieve Courier files
            listContext.Strategy = new Workers.FolderDriver.Strategy.FolderDriverCourierStrategy(sourceType, rootPath, string.Empty, dummyOwner);
            int result = listContext.ListVersions(listContext.ContextList, 0);
            if (CancellationPending) { return null; }

            // Retrieve IEC files
            listContext.Strategy = new Workers.FolderDriver.Strategy.FolderDriverIEC103Strategy(sourceType, rootPath, string.Empty, dummyOwner);
            // The running count from the Courier pass is passed as the starting count, so the IEC
            // pass continues its progress numbering after it.
            result += listContext.ListVersions(listContext.ContextList, result);
            if (CancellationPending) { return null; }

            /* Get type details of each type. */
            Workers.Interface.Context.GetDetailsContext getDetailsContext = Workers.Interface.Context.GetDetailsContext.Instance();
            // The details context is given the same list object, so the Modbus details are added
            // to the elements listed above.
            getDetailsContext.ContextList = listContext.ContextList;
            getDetailsContext.Strategy = new Workers.FolderDriver.Strategy.FolderDriverModbusStrategy(sourceType, rootPath, string.Empty, dummyOwner);
            getDetailsContext.GetDetails();
            if (CancellationPending) { return null; }

            directoriesToCheck.Clear();

            // Every model file of every DeviceType is expected at rootPath combined with its
            // FileSource.
            foreach (TORVATRA.Driver.Interface.IElement element in listContext.ContextList)
            {
                if (element is TORVATRA.Driver.Element.DeviceType)
                {
                    foreach (TORVATRA.Driver.Interface.IModelFile file in (element as TORVATRA.Driver.Element.DeviceType).ModelFiles)
                    {
                        if (file is TORVATRA.Driver.Abstract.AbstractModelFile)
                        {
                            this.addFileToCheck(Path.Combine(rootPath, (file as TORVATRA.Driver.Abstract.AbstractModelFile).FileSource), directoriesToCheck);
                        }
                    }
                }
            }

            // This pass walks the details context's list and may meet the same elements again.
            // addFileToCheck ignores names it has already recorded.
            foreach (TORVATRA.Driver.Interface.IElement element in getDetailsContext.ContextList)
            {
                if (element is TORVATRA.Driver.Element.DeviceType)
                {
                    foreach (TORVATRA.Driver.Interface.IModelFile file in (element as TORVATRA.Driver.Element.DeviceType).ModelFiles)
                    {
                        if (file is TORVATRA.Driver.Abstract.AbstractModelFile)
                        {
                            this.addFileToCheck(Path.Combine(rootPath, (file as TORVATRA.Driver.Abstract.AbstractModelFile).FileSource), directoriesToCheck);
                        }
                    }
                }
            }

            return directoriesToCheck;
        }

        /// <summary>
        /// Splits a file URL into a directory key and a file name. For example, ".../Courier/a.dnp"
        /// and ".../Courier/b.gsl" share one key holding a.dnp and b.gsl.
        /// </summary>
        private void addFileToCheck(string filePath, Dictionary<string, ICollection<string>> directoriesToCheck)
        {
            string dirPath = System.IO.Path.GetDirectoryName(filePath);
            dirPath = dirPath.Replace("\\", "/");
            // These replacements expect GetDirectoryName to have collapsed the scheme's "//" into
            // "scheme:/", and they double the slash again so the key is a usable URL.
            if (dirPath.StartsWith("https:/"))
            {
                dirPath = dirPath.Replace("https:/", "https://");
            }
            if (dirPath.StartsWith("http:/"))
            {
                dirPath = dirPath.Replace("http:/", "http://");
            }
            else
            {
                dirPath = dirPath.Replace("ftp:/", "ftp://");
            }
            if (!directoriesToCheck.ContainsKey(dirPath))
            {
                directoriesToCheck.Add(dirPath, new List<string>());
            }

            string fileName = System.IO.Path.GetFileName(filePath);
            // Names are compared case-sensitively here, so a repeat that differs only in case is
            // kept as a second entry.
            if (!directoriesToCheck[dirPath].Contains(fileName))
            {
                directoriesToCheck[dirPath].Add(fileName);
            }
        }

        /// <summary>
        /// Compares each directory's expected names against one FTP listing of that directory.
        /// Returns null if cancelled, which OnDoWork reports as false.
        /// </summary>
        private List<string> findMissingFilesViaFTP(Dictionary<string, ICollection<string>> directoriesToCheck)
        {
            List<string> missingList = new List<string>();
            foreach (string directory in directoriesToCheck.Keys)
            {
                if (CancellationPending) { return null; }

                ICollection<string> itemsInDir = getFilenamesInFtpDirectory(directory);
                // No listing, because the directory is absent or unavailable, makes every expected
                // file in it count as missing.
                if (itemsInDir == null)
                {
                    foreach (string file in directoriesToCheck[directory])
                    {
                        missingList.Add(directory + "/" + file);
                    }
                    continue;
                }

                foreach (string file in directoriesToCheck[directory])
                {
                    // The listing holds upper-cased names, so the expected name is upper-cased
                    // too, which makes the match case-insensitive.
                    if (!itemsInDir.Contains(file.ToUpper()))
                    {
                        missingList.Add(directory + "/" + file);
                    }
                }
            }
            return missingList;
        }

        /// <summary>
        /// Returns the upper-cased bare names in an FTP directory. It returns null when the
        /// directory is not found, when the server reports itself temporarily unavailable, or when
        /// no response stream comes back. Login failures throw UserCannotLogInException. Other
        /// failures use up one of TryNumber attempts, and the last one rethrows. With a TryNumber
        /// of zero or less the loop never runs and null is returned.
        /// </summary>
        private ICollection<string> getFilenamesInFtpDirectory(string directoryPath)
        {
            int tryNumber = DriverServiceSettings.TryNumber;

            Stream responseStream = null;
            StreamReader reader = null;
            WebResponse webResponse = null;
            FtpWebRequest request = null;

            while (tryNumber > 0)
            {
                try
                {
                    // ListDirectory asks only for entry names, which are read below as text lines.
                    request = FtpHttpStream.GetFTPRequest(new Uri(directoryPath), System.Net.WebRequestMethods.Ftp.ListDirectory);

                    /* Set the ascii.*/
                    request.UseBinary = false;

                    /*	Close connection after command. */
                    request.KeepAlive = false;

                    /* Stablish the connection*/
                    if (request != null)
                    {
                        webResponse = FtpHttpStream.GetWebResponse(request);
                    }

                    /* Get response stream*/
                    if (webResponse != null)
                    {
                        responseStream = webResponse.GetResponseStream();
                    }

                    /* If response stream is null, so it's because file couldn't be readed. */
                    if (responseStream == null)
                    {
                        return null;
                    }

                    /* Read stream. */
                    reader = new StreamReader(responseStream);
                    // The listing has one entry per line, and the empty pieces left between CR and
                    // LF are dropped.
                    string[] itemArray = reader.ReadToEnd().Split(new char[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries);

                    ICollection<string> items = new List<string>();
                    foreach (string item in itemArray)
                    {
                        // GetFileName strips any leading path a server puts on an entry, so
                        // "Courier/a.dnp" is stored as "A.DNP".
                        items.Add(Path.GetFileName(item).ToUpper());
                    }

                    return items;
                }
                catch (Exception ex)
                {
                    bool userCanLogIn = false;
                    var webEx = ex as WebException;
                    if (webEx != null)
                    {
                        var ftpResponse = webEx.Response as System.Net.FtpWebResponse;
                        if (ftpResponse != null)
                        {
                            // These two FTP replies count as the directory being absent rather
                            // than as a retryable failure, so all its expected files are reported
                            // missing.
                            if (ftpResponse.StatusCode == System.Net.FtpStatusCode.ActionNotTakenFileUnavailable
                                || (ftpResponse.StatusCode == System.Net.FtpStatusCode.ServiceTemporarilyNotAvailable))
                            {
                                return null;
                            }
                        }

                        // When HandleWebException returns true, the attempt counter is left
                        // unchanged and the request is sent again.
                        userCanLogIn = FtpHttpStream.HandleWebException(webEx, directoryPath);
                        if (!userCanLogIn)
                        {
                            if (FtpHttpStream.UserCannotLogin(webEx))
                            {
                                throw new Exceptions.UserCannotLogInException();
                            }

                            userCanLogIn = false;
                        }
                    }

                    if (userCanLogIn == false)
                    {
                        tryNumber--;
                        if (tryNumber == 0)
                        {
                            // After the last attempt, the caught exception propagates through
                            // findMissingFilesViaFTP and out of OnDoWork.
                            throw;
                        }
                    }
                }
                finally
                {
                    // Cleanup runs after every attempt, including the ones that return, so each
                    // retry opens a new request and response.
                    if (reader != null)
                    {
                        reader.Close();
                    }

                    if (responseStream != null)
                    {
                        responseStream.Dispose();
                    }

                    if (webResponse != null)
                    {
                        webResponse.Close();
                    }

                    if (request != null)
                    {
                        request = null;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// A file is listed as missing whenever the HEAD check returns false, and that includes a
        /// server that kept failing. Returns null if cancelled between directories.
        /// </summary>
        private List<string> findMissingFilesViaHTTP(Dictionary<string, ICollection<string>> directoriesToCheck)
        {
            List<string> missingList = new List<string>();
            string filepath;
            foreach (string directory in directoriesToCheck.Keys)
            {
                if (CancellationPending) { return null; }

                foreach (string file in directoriesToCheck[directory])
                {
                    filepath = directory + "/" + file;
                    if (!this.CheckWhetherFileExistsOnHTTPServer(filepath))
                    {
                        missingList.Add(filepath);
                    }
                }
            }
            return missingList;
        }

        /// <summary>
        /// Returns true as soon as a HEAD request gets a response, and false at once on 404. Login
        /// failures throw UserCannotLogInException. Other failures use up TryNumber attempts and
        /// then give false instead of throwing, unlike the FTP listing.
        /// </summary>
        private bool CheckWhetherFileExistsOnHTTPServer(string fileNameWithFullPath)
        {
            int tryNumber = DriverServiceSettings.TryNumber;

            WebResponse webResponse = null;

            while (tryNumber > 0)
            {
                try
                {
                    System.Net.HttpWebRequest request = FtpHttpStream.GetHTTPRequest(new Uri(fileNameWithFullPath), System.Net.WebRequestMethods.Http.Head);
                    request.KeepAlive = false;
                    webResponse = FtpHttpStream.GetWebResponse(request);
                    // The finally block still closes the response on this return.
                    return true;
                }
                catch (Exception ex)
                {
                    bool userCanLogIn = false;
                    if (ex is WebException webEx)
                    {
                        if (webEx.Response is System.Net.HttpWebResponse httpResponse && httpResponse.StatusCode == System.Net.HttpStatusCode.NotFound)
                        {
                            return false;
                        }
                        userCanLogIn = FtpHttpStream.HandleWebException(webEx, fileNameWithFullPath);
                        if (!userCanLogIn)
                        {
                            if (FtpHttpStream.UserCannotLogin(webEx))
                            {
                                throw new Exceptions.UserCannotLogInException();
                            }
                            userCanLogIn = false;
                        }
                    }

                    if (userCanLogIn == false)
                    {
                        tryNumber--;
                        if (tryNumber == 0)
                        {
                            return false;
                        }
                    }
                }

                finally
                {
                    if (webResponse != null)
                    {
                        webResponse.Close();
                    }
                }
            }
            return false;
        }
    }
}
