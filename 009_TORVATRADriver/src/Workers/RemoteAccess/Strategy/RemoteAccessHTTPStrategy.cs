/*
 * Checks an HTTP repository by requesting its index file rather than the bare URL. It builds the
 * address from the repository path plus the common index path and file name, and treats any
 * response as access. Failures are mapped by the shared handler, and the response is closed in
 * finally.
 */
using System;
using System.IO;
using System.Net;
using TORVATRA.Driver.Common;

namespace TORVATRA.Driver.Workers.RemoteAccess.Strategy
{
    public class RemoteAccessHTTPStrategy : RemoteAccessCommonStrategy
    {
        public override bool CheckAccess(string path)
        {
            WebResponse response = null;

            try
            {
                UriBuilder builder = new UriBuilder(path);
                builder.Path = Path.Combine(builder.Path, Path.Combine(Commons.IndexPath, Commons.IndexFileName));

                WebRequest request = null;

                lock (this)
                {
                    request = FtpHttpStream.GetWebRequest(builder.Uri);
                }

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
