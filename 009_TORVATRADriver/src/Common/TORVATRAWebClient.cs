using System;
using System.Net;
using TORVATRA.Driver.ServiceClasses;

namespace TORVATRA.Driver.Common
{
	/// <summary>
	/// This class is extended form Web Client to include
	/// implementations to the data model server (protected server).
	/// </summary>
	public class TORVATRAWebClient : WebClient
	{
		///######################################################################
		///
		/// Public / Internal Methods
		///
		///######################################################################
		public TORVATRAWebClient()
			:
            base()
		{

		}

        /// <summary>
        /// A successful download resets the shared auth counter. Failures are rethrown unchanged
        /// and leave the counter as it was.
        /// </summary>
        public byte[] DownloadDataFromServer(Uri address)
        {
            try
            {
                byte[] returnArray = DownloadData(address);
                TORVATRAAuth.ResetCounter();
                return returnArray;                
            }
            catch
            {
                throw;
            }
        }        
	}
}
