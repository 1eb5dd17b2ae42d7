/*
 * Builds FTP and HTTP(S) requests carrying the credentials stored in TORVATRAAuth.AuthObject, and
 * sorts WebExceptions into "retry", "login failed" and "file not found". Callers create a request
 * with GetWebRequest and call GetWebResponse. On a WebException they call HandleWebException,
 * whose true result means "send the request again", and then UserCannotLogin to detect a final
 * login failure. State is static and shared by all callers: a cached NetworkCredential, the retry
 * toggle used by OnAuthenticationRequired, the certificate-callback flag and the server
 * description. When stored credentials fail twice in a row, AuthenticationRequired is raised so a
 * handler can supply new ones.
 */
using TORVATRA.Driver.ServiceSharedClasses;
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Security;
using System.Security.Cryptography.X509Certificates;
using System.Text;


namespace TORVATRA.Driver.Common
{
    /// <summary>
    /// Carries the host and server description to AuthenticationRequired handlers. A handler
    /// accepts by filling Login and Password and setting Canceled to false; Canceled starts as
    /// true, so having no handler, or a handler that leaves it unchanged, counts as cancelling.
    /// </summary>
    [DebuggerDisplay("User = {mUser}, Password = {mPass}, Host = {mHostName}")]
    public class AuthReqEventArgs : EventArgs
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mUser = string.Empty;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mPass = string.Empty;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mHostName = string.Empty;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool mCanceled = true;

        private string mServerDescription = string.Empty;

        public AuthReqEventArgs(string hostName, string serverDescription)
        {
            mHostName = hostName;
            mServerDescription = serverDescription;
        }



        public string Login { get => mUser; set => mUser = value; }

        public string Password { get => mPass; set => mPass = value; }

        public bool Canceled { get => mCanceled; set => mCanceled = value; }

        public string HostName => mHostName;

        public string ServerDescritpion { get => mServerDescription; set => mServerDescription = value; }
    }

    public static class FtpHttpStream
    {
        /// <summary>
        /// Raised with a null sender by OnAuthenticationRequired, only on the second consecutive
        /// authentication failure.
        /// </summary>
        public static event EventHandler<AuthReqEventArgs> AuthenticationRequired;

        /// <summary>
        /// Process-wide flag; once set, later https requests add no further validation callback.
        /// </summary>
        private static bool SetupHttpsCertificateInitialized = false;

        /// <summary>
        /// Puts the stored username and password both into the URI and into Credentials. Throws
        /// NotSupportedException when AuthObject is not StdAuthData.
        /// </summary>
        public static WebRequest GetWebRequest(Uri url)
        {
            UriBuilder fullPathUrl = new UriBuilder(url);
            StdAuthData authData = TORVATRAAuth.AuthObject as StdAuthData;
            if (authData == null)
            {
                throw new System.NotSupportedException();
            }

            fullPathUrl.UserName = authData.Username;
            fullPathUrl.Password = authData.Password;

            WebRequest request = WebRequest.Create(fullPathUrl.Uri);

            InitWebRequestObject(request);
            SetupHttpsCertificate(url.ToString());
            Trace.WriteLine(string.Format("GetWebRequest(); available SecurityProtocols: {0}", ServicePointManager.SecurityProtocol.ToString()), nameof(FtpHttpStream));
            return request;
        }

        /// <summary>
        /// Shared cache, replaced only when the stored username or password differs from the cached
        /// one.
        /// </summary>
        private static NetworkCredential networkCredential;

        private static void InitWebRequestObject(WebRequest webRequest)
        {
            StdAuthData authData = TORVATRAAuth.AuthObject as StdAuthData;
            if (authData == null)
            {
                throw new System.NotSupportedException();
            }
            if (networkCredential == null ||
                !networkCredential.UserName.Equals(authData.Username) || !networkCredential.Password.Equals(authData.Password))
            {
                networkCredential = new NetworkCredential(authData.Username, authData.Password);
            }
            webRequest.Credentials = networkCredential;
            // Timeout in milliseconds: 10000 means 10 seconds for every request built here.
            webRequest.Timeout = 10000;
            if (DriverSettings.UseProxyAuthentication)
            {
                // Proxy credentials come from DriverSettings and are applied only when proxy
                // authentication is switched on.
                webRequest.Proxy.Credentials = new NetworkCredential(DriverSettings.ProxyLogin, DriverSettings.ProxyPassword);
            }
        }

        /// <summary>
        /// Same as GetWebRequest, but returns a typed HTTP request with the given method set.
        /// </summary>
        public static HttpWebRequest GetHTTPRequest(Uri url, string method)
        {
            StdAuthData authData = TORVATRAAuth.AuthObject as StdAuthData;
            if (authData == null)
            {
                throw new System.NotSupportedException();
            }
            UriBuilder fullPathUrl = new UriBuilder(url);
            fullPathUrl.UserName = authData.Username;
            fullPathUrl.Password = authData.Password;

            HttpWebRequest request = WebRequest.Create(fullPathUrl.Uri) as HttpWebRequest;
            request.Method = method;

            InitWebRequestObject(request);
            SetupHttpsCertificate(url.ToString());
            Trace.WriteLine(string.Format("GetHTTPRequest(); available SecurityProtocols: {0}", ServicePointManager.SecurityProtocol.ToString()), nameof(FtpHttpStream));
            return request;
        }

        /// <summary>
        /// Same as GetWebRequest, but returns a typed FTP request with the given method set.
        /// </summary>
        public static FtpWebRequest GetFTPRequest(Uri url, string method)
        {
            StdAuthData authData = TORVATRAAuth.AuthObject as StdAuthData;
            if (authData == null)
            {
                throw new System.NotSupportedException();
            }
            UriBuilder fullPathUrl = new UriBuilder(url);
            fullPathUrl.UserName = authData.Username;
            fullPathUrl.Password = authData.Password;

            FtpWebRequest request = WebRequest.Create(fullPathUrl.Uri) as FtpWebRequest;
            request.Method = method;

            InitWebRequestObject(request);
            SetupHttpsCertificate(url.ToString());
            Trace.WriteLine(string.Format("GetFTPRequest(); available SecurityProtocols: {0}", ServicePointManager.SecurityProtocol.ToString()), nameof(FtpHttpStream));
            return request;
        }

        public static WebResponse GetWebResponse(WebRequest req)
        {
            try
            {
                // Failures are rethrown unchanged so the caller can pass them to
                // HandleWebException.
                WebResponse wr = req.GetResponse();
                // A successful response resets the auth failure counter kept by TORVATRAAuth.
                TORVATRAAuth.ResetCounter();
                return wr;
            }
            catch
            {
                throw;
            }
        }

        private static string mServerDescription = string.Empty;

        /// <summary>
        /// True after one silent retry with stored credentials; the next authentication failure
        /// then prompts through the event.
        /// </summary>
        private static bool tryAgainFailed = false;

        /// <summary>
        /// Returns true when the caller should repeat the request. HTTP 401 and FTP
        /// NotLoggedIn/SendPasswordCommand go to OnAuthenticationRequired, and FTP
        /// BadCommandSequence always retries. Not-found cases are logged with the short file name
        /// and return false. Connect failures, and responses that are neither HTTP nor FTP (such as
        /// a null response), also return false.
        /// </summary>
        public static bool HandleWebException(WebException exc, string filename)
        {
            string shortFilename = Path.GetFileName(filename);

            if (exc.Response is HttpWebResponse)
            {
                HttpWebResponse res = exc.Response as HttpWebResponse;
                switch (res.StatusCode)
                {
                    case HttpStatusCode.Unauthorized:
                        return OnAuthenticationRequired(res.ResponseUri.Host);
                    case HttpStatusCode.NotFound:
                        OnFileNotFound(shortFilename);
                        break;
                }
            }
            else if (exc.Response is FtpWebResponse)
            {
                if (exc.Status == WebExceptionStatus.ConnectFailure)
                {
                    return false;
                }

                FtpWebResponse res = exc.Response as FtpWebResponse;
                switch (res.StatusCode)
                {
                    case FtpStatusCode.ActionNotTakenFileUnavailable:
                    case FtpStatusCode.ServiceTemporarilyNotAvailable:
                        OnFileNotFound(shortFilename);
                        break;

                    case FtpStatusCode.NotLoggedIn:
                    case FtpStatusCode.SendPasswordCommand:
                        return OnAuthenticationRequired(res.ResponseUri.Host);
                    case FtpStatusCode.BadCommandSequence:
                        return true; // path of the request is incorrect, but without relation to login --> restart request
                    default:
                        // The numeric FTP reply code is cast to HttpStatusCode, so an FTP code
                        // equal to 401 or 403 also leads to authentication handling.
                        if ((HttpStatusCode)res.StatusCode == HttpStatusCode.Unauthorized ||
                            (HttpStatusCode)res.StatusCode == HttpStatusCode.Forbidden)
                        {
                            return OnAuthenticationRequired(res.ResponseUri.Host);
                        }
                        break;
                }
            }
            return false;
        }

        public static string ServerDescription { get => mServerDescription; set => mServerDescription = value; }

        /// <summary>
        /// True only for HTTP 401 or FTP NotLoggedIn. Callers check it after HandleWebException
        /// declines a retry.
        /// </summary>
        public static bool UserCannotLogin(WebException exc)
        {
            if (exc.Response is HttpWebResponse)
            {
                HttpWebResponse res = exc.Response as HttpWebResponse;
                if (res.StatusCode == HttpStatusCode.Unauthorized)
                {
                    return true;
                }
                return false;
            }
            else if (exc.Response is FtpWebResponse)
            {
                if (exc.Status == WebExceptionStatus.ConnectFailure)
                {
                    return false;
                }
                FtpWebResponse res = exc.Response as FtpWebResponse;
                if (res.StatusCode == FtpStatusCode.NotLoggedIn)
                {
                    return true;
                }
                return false;
            }
            return false;
        }

        /// <summary>
        /// True for HTTP 404 or FTP ActionNotTakenFileUnavailable/OrBusy; a connect failure counts
        /// as false.
        /// </summary>
        public static bool FileUnavailable(WebException exc)
        {
            if (exc.Response is HttpWebResponse)
            {
                HttpWebResponse res = exc.Response as HttpWebResponse;
                if (res.StatusCode == HttpStatusCode.NotFound)
                {
                    return true;
                }
                return false;
            }
            else if (exc.Response is FtpWebResponse)
            {
                if (exc.Status == WebExceptionStatus.ConnectFailure)
                {
                    return false;
                }
                FtpWebResponse res = exc.Response as FtpWebResponse;
                if (res.StatusCode == FtpStatusCode.ActionNotTakenFileUnavailable ||
                    res.StatusCode == FtpStatusCode.ActionNotTakenFileUnavailableOrBusy)
                {
                    return true;
                }
                return false;
            }
            return false;
        }

        /// <summary>
        /// On the first https URI in the process, adds a validation callback that accepts a
        /// certificate only when there are no SSL policy errors.
        /// </summary>
        private static void SetupHttpsCertificate(string uri)
        {
            if (!string.IsNullOrEmpty(uri) && uri.StartsWith("https://", StringComparison.InvariantCultureIgnoreCase))
            {
                if (!SetupHttpsCertificateInitialized)
                {
                    ServicePointManager.ServerCertificateValidationCallback = (RemoteCertificateValidationCallback)Delegate.Combine(ServicePointManager.ServerCertificateValidationCallback, new RemoteCertificateValidationCallback(
                    delegate (object sender, X509Certificate cert, X509Chain chain, SslPolicyErrors sslError)
                    {
                        return sslError == SslPolicyErrors.None;
                    }));
                    SetupHttpsCertificateInitialized = true;
                }
            }
        }

        /// <summary>
        /// Alternates between a silent retry and a prompt. Trace: first 401 sets the toggle and
        /// returns true; the retry fails again, so the toggle is cleared and handlers are asked.
        /// Accepting stores the new credentials and returns true; cancelling keeps the username,
        /// empties the password and returns false.
        /// </summary>
        private static bool OnAuthenticationRequired(string hostName)
        {
            StdAuthData authData = TORVATRAAuth.AuthObject as StdAuthData;
            if (authData == null)
            {
                throw new System.NotSupportedException();
            }

            AuthReqEventArgs evArgs = new AuthReqEventArgs(hostName, ServerDescription);


            if (!tryAgainFailed)
            {
                evArgs.Login = authData.Username;
                evArgs.Password = authData.Password;
                tryAgainFailed = true;
                return true;
            }
            else
            {
                tryAgainFailed = false;
            }

            AuthenticationRequired?.Invoke(null, evArgs);


            // New credentials replace AuthObject, so the next GetWebRequest and the cached
            // NetworkCredential pick them up.
            if (!evArgs.Canceled)
            {
                //update authentication object in TORVATRAAuth
                TORVATRAAuth.AuthObject = new StdAuthData(evArgs.Login, evArgs.Password);
                return true;
            }
            else
            {
                TORVATRAAuth.AuthObject = new StdAuthData(authData.Username, string.Empty);
                return false;
            }
        }

        /// <summary>
        /// Logs a localized "not found on remote server" message; this does not affect whether a
        /// retry happens.
        /// </summary>
        private static void OnFileNotFound(string file)
        {
            TORVATRA.Logger.TORVATRALog.Error($"{Melrovex.Globalization.LanguageResources.GetString("File")}: {file} {Melrovex.Globalization.LanguageResources.GetString("NotFoundOnRemoteServer")}");
        }
    }
}
