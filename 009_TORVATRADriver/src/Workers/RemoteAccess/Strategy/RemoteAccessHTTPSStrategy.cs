/*
 * Checks an HTTPS path by requesting the URL exactly as given, with the request's default method.
 * Any response counts as access, failures go through the shared mapping, and the response is
 * closed in finally.
 */
using System;
using System.Net;
using TORVATRA.Driver.Common;

namespace TORVATRA.Driver.Workers.RemoteAccess.Strategy
{
    public class RemoteAccessHTTPSStrategy : RemoteAccessCommonStrategy
    {
        public override bool CheckAccess(string path)
        {
            WebResponse response = null;

            try
            {
                UriBuilder builder = new UriBuilder(path);

                WebRequest request = null;

                lock (this)
                {
                    request = FtpHttpStream.GetWebRequest(builder.Uri);
                }

                // A null request means nothing is sent, and the method still reports access.
                if (request != null)
                    response = request.GetResponse();

                return true;
            }
            catch (Exception ex)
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
