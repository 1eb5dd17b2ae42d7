/*
 * Defines the per-scheme access check used by the remote-access workers, along with the shared
 * credential handling and exception mapping. GetStrategyByPath picks a subclass from the path
 * prefix. Subclasses implement CheckAccess and pass their exceptions to ProcessExceptions, which
 * turns refusal into false and a missing file into true, and rethrows anything else.
 */
using System;
using System.Globalization;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.ServiceSharedClasses;
using TORVATRA.Logger;
using System.Net;

namespace TORVATRA.Driver.Workers.RemoteAccess.Strategy
{
    public abstract class RemoteAccessCommonStrategy
    {
        #region Public methods

        public abstract bool CheckAccess(string path);

        /// <summary>
        /// Default behavior: the credentials replace the process-wide authentication object and
        /// stay there after the call, and the answer comes from a fresh CheckAccess.
        /// </summary>
        public virtual bool SetAccess(string path, RemoteCredential credentials)
        {
            TORVATRAAuth.AuthObject = credentials.AuthObject;
            return CheckAccess(path);
        }

        /// <summary>
        /// Mapping: UnauthorizedAccessException and a failed web login give false. A web error for
        /// an unavailable file gives true, because the server was reached with valid credentials.
        /// Any other exception is logged and thrown again.
        /// </summary>
        protected bool ProcessExceptions(Exception exception)
        {
            if (exception is UnauthorizedAccessException)
            {
                return false;
            }
            else if (exception is WebException && FtpHttpStream.UserCannotLogin(exception as WebException))
            {
                return false;
            }
            else if (exception is WebException && FtpHttpStream.FileUnavailable(exception as WebException))
            {
                return true;
            }

            TORVATRALog.Debug(string.Format("Checking Access exception. Message: {0}", exception.Message));
            throw exception;
        }

        #endregion
        #region Factory Method

        public static RemoteAccessCommonStrategy GetStrategyByPath(string path)
        {
            var compareInfo = CultureInfo.InvariantCulture.CompareInfo;

            if (compareInfo.IsPrefix(path, "ftp://"))
            {
                return new RemoteAccessFTPStrategy();
            }
            if (compareInfo.IsPrefix(path, "http://"))
            {
                return new RemoteAccessHTTPStrategy();
            }
            if (compareInfo.IsPrefix(path, "https://"))
            {
                return new RemoteAccessHTTPSStrategy();
            }
            if (compareInfo.IsPrefix(path, "box://"))
            {
                return new RemoteAccessBOXStrategy();
            }
            else
            {
                return new RemoteAccessLocalStrategy();
            }

        }

        #endregion
    }
}
