/*
 * Checks an FTP path by sending a directory LIST request. Any response counts as access. Failures
 * go to the shared exception mapping, and the response is always closed afterwards.
 */
using System;
using System.Net;
using TORVATRA.Driver.Common;

namespace TORVATRA.Driver.Workers.RemoteAccess.Strategy
{
    public class RemoteAccessFTPStrategy : RemoteAccessCommonStrategy
    {
        public override bool CheckAccess(string path)
        {
            WebResponse response = null;

            try
            {
                UriBuilder builder = new UriBuilder(path);

                WebRequest request = null;

                // The request is built while holding a lock on this strategy object.
                lock (this)
                {
                    request = FtpHttpStream.GetWebRequest(builder.Uri);
                }

                // When no request is produced, nothing is sent and the check still returns true.
                if (request != null)
                {
                    request.Method = "LIST";
                    response = request.GetResponse();
                }
                return true;
            }
            catch(Exception ex)
            {
                return ProcessExceptions(ex);
            }
            finally
            {
                if (response != null)
                    response.Close();
            }
        }
    }
}
