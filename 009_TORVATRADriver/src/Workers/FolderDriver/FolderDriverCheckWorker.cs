/*
 * Checks whether a configured source path exists, in the background, and keeps two answers apart:
 * e.Result tells whether the check itself could be carried out, and IsSourceExist tells whether
 * the source was found. The source type from Pathing decides how to check. A local folder is
 * tested with Directory.Exists. An ftp, http or https path is probed with a web request, and a
 * WebException is sorted by FtpHttpStream.FileUnavailable. A Box source is checked only by
 * building a client. Any other source type leaves e.Result unset.
 */
using System;
using System.ComponentModel;
using System.Net;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Workers.Interface;
using TORVATRA.Logger;
using System.Globalization;

namespace TORVATRA.Driver.Workers.FolderDriver
{
	#region FolderDriverCheckWorker
	public class FolderDriverCheckWorker : BackgroundOperation
    {
		#region Data members

	    private readonly string _remotePath;
	    public bool IsSourceExist
	    {
	        get { return _isSourceExist; }
            private set { _isSourceExist = value; }
        }

	    /// <summary>
	    /// Starts true and is set false only when a folder or remote file is reported missing, so a
	    /// failed check (e.Result false) still reads as existing; callers must look at e.Result
	    /// first.
	    /// </summary>
	    private bool _isSourceExist = true;
		
		#endregion

		#region Constructors

		public FolderDriverCheckWorker(string remotePath)
        {
			_remotePath = remotePath;
        }

		#endregion

		protected override void OnDoWork(DoWorkEventArgs e)
        {
			SourceTypeEnum sourceType = Pathing.GetSourceType(_remotePath);
			if (sourceType == SourceTypeEnum.Folder)
			{
			    if (!System.IO.Directory.Exists(_remotePath))
			    {
			        _isSourceExist = false;
			    }
                // The check succeeded even when the folder is missing; the missing folder is
                // reported through IsSourceExist, not here.
                e.Result = true;
            }
			else if (sourceType == SourceTypeEnum.Ftp ||
				sourceType == SourceTypeEnum.Http ||
				sourceType == SourceTypeEnum.Https)
			{
			    WebResponse webResponse = null;
			    WebRequest webRequest = null;
                try
                {
                    CompareInfo invariantComparer = CultureInfo.InvariantCulture.CompareInfo;
                    UriBuilder uri = new UriBuilder(_remotePath);
                    // The lock is taken on this worker instance, so it only serializes request
                    // creation between callers sharing the same worker.
                    lock (this)
                    {
                        webRequest = FtpHttpStream.GetWebRequest(uri.Uri);
                    }
                    if (webRequest != null)
                    {
                        if (invariantComparer.IsPrefix(_remotePath, "ftp://"))
                        {
                            webRequest.Method = WebRequestMethods.Ftp.ListDirectoryDetails;
                        }
                        // A failed request throws WebException here, so the success flags below
                        // are reached only when a response arrives.
                        webResponse = webRequest.GetResponse();
                        _isSourceExist = true;
                        e.Result = true;
                    }
                }
                catch (Exception exp)
                {
                    if (exp is WebException)
                    {
                        // Only an "unavailable" error counts as a completed check with a missing
                        // source; any other web error or exception sets e.Result false and leaves
                        // IsSourceExist as it was.
                        if (FtpHttpStream.FileUnavailable(exp as WebException))
                        {
                            _isSourceExist = false;
                            e.Result = true;
                        }
                        else
                        {
                            e.Result = false;
                        }
                    }
                    else
                    {
                        e.Result = false;
                    }
                }
                finally
                {
                    // Runs after e.Result has been set on every branch, and before the response is
                    // closed.
                    base.OnDoWork(e);
                    if(webResponse != null)
                    {
                        webResponse.Close();
                    }
                }
			}
			else if (sourceType == SourceTypeEnum.Box)
            {
				try
				{
				// Creating the client is the whole Box check; IsSourceExist is never changed on
				// this branch.
				TORVATRABox boxClient = new TORVATRABox();

					e.Result = true;
				}
				catch(Exception exp) 
				{
					TORVATRALog.Debug(string.Format("FolderDriverCheckWorker: OnDoWork for BOX failed: {0}", exp));
					e.Result = false;
				}
			}
		}
	}
	#endregion
}
