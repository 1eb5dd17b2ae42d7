/*
 * Checks in the background, with cancellation support, whether a URL serves an index. IsActive
 * downloads the content over HTTP or FTP and accepts it only if it contains a Types element
 * carrying a Version attribute. The outcome is set as the boolean e.Result.
 */
using TORVATRA.Driver.Workers.Interface;
using Melrovex.Globalization;
using TORVATRA.Driver.Exceptions;
using System.IO.Compression;

using System;
using System.ComponentModel;
using System.IO;
using System.Net;
using System.Linq;
using TORVATRA.Driver.Common;

namespace TORVATRA.Driver.Workers.FileIndexer
{
    public class FileIndexerValidateServerWorker : BackgroundOperation
    {
        private string mUrlToValidate;

        public FileIndexerValidateServerWorker(string urlToValidate)
        {
            mUrlToValidate = urlToValidate;
            this.WorkerSupportsCancellation = true;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            // Result is preset to false, so a thrown exception, including
            // UserCannotLogInException, leaves a false result.
            e.Result = false;
            try
            {
                e.Result = IsActive(mUrlToValidate, e);
            }
            finally
            {
                base.OnDoWork(e);
            }
        }

        /// <summary>
        /// Returns true only for non-empty content containing the text &lt;Types Version=".
        /// Not-found replies return false at once, and login failures throw. Other failures are
        /// retried up to TryNumber times and then give false, and a TryNumber of zero or less gives
        /// false without sending any request.
        /// </summary>
        private bool IsActive(string urlToValidate, DoWorkEventArgs e)
        {
            int tryNumber = DriverServiceSettings.TryNumber;

            Stream responseStream = null;
            StreamReader reader = null;
            WebResponse webResponse = null;
            WebRequest request = null;

            while (tryNumber > 0)
            {
                // Cancellation is checked before each attempt, and it sets e.Cancel as well as
                // returning false.
                if (CancellationPending)
                {
                    e.Cancel = true;
                    return false;
                }

                try
                {
                    request = FtpHttpStream.GetWebRequest(new Uri(urlToValidate));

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

                    /* If response stream is null, so it's because file couldn't be readded, so return the empty zip. */
                    if (responseStream == null)
                    {
                        return false;
                    }

                    /* Read stream. */
                    reader = new StreamReader(responseStream);
                    string content = reader.ReadToEnd();

                    if (!string.IsNullOrEmpty(content))
                    {
                        // This is a plain text search, not XML parsing. Content such as <Types
                        // Version="2"> passes, while a page that merely mentions Types does not.
                        return content.Contains("<Types Version=\"");
                    }

                    return false;
                }
                catch (Exception ex)
                {
                    bool userCanLogIn = false;
                    var webEx = ex as WebException;
                    if (webEx != null)
                    {
                        var httpResponse = webEx.Response as System.Net.HttpWebResponse;
                        var ftpResponse = webEx.Response as System.Net.FtpWebResponse;

                        // An HTTP 404 means the index is absent, so the result is false without
                        // retrying.
                        if (httpResponse != null)
                        {
                            if (httpResponse.StatusCode == System.Net.HttpStatusCode.NotFound)
                            {
                                return false;
                            }
                        }

                        // These two FTP replies are also final answers rather than retryable
                        // failures.
                        if (ftpResponse != null)
                        {
                            if (ftpResponse.StatusCode == System.Net.FtpStatusCode.ActionNotTakenFileUnavailable
                                || (ftpResponse.StatusCode == System.Net.FtpStatusCode.ServiceTemporarilyNotAvailable))
                            {
                                return false;
                            }
                        }
                        // A true result from HandleWebException means try again without using up
                        // an attempt.
                        userCanLogIn = FtpHttpStream.HandleWebException(webEx, urlToValidate);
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
                    // Cleanup runs after each attempt, including the returns above, so each retry
                    // starts with a new request.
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

            return false;
        }

    }
}
