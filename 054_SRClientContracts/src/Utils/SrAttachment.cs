using System.Collections.Generic;
using System.Linq;
using SR.Client.Contracts.Data;

namespace SR.Client.Contracts.Utils
{
	/// <summary>
	/// Queues uploads and hands out results once; each getter clears its state after reading.
	/// </summary>
	public class SrAttachment
	{
		private List<DocumentParameter> documentsToUpload;
		private DocumentParameter downloadedDocument;

		public void AddDocumentForUpload(string filePath)
		{
			AddDocumentForUpload(DocumentParameter.FromFile(filePath));
		}

		public void AddDocumentForUpload(DocumentParameter parameter)
		{
			if(documentsToUpload == null)
				documentsToUpload = new List<DocumentParameter>();

			documentsToUpload.Add(parameter);
		}

		public IEnumerable<DocumentParameter> GetDocumentsToUpload()
		{
			// Returns an empty set if nothing was queued since the last call, because the list is null until the
			// first add.
			var result = documentsToUpload == null ? new List<DocumentParameter>() : documentsToUpload.ToList();
			documentsToUpload = null;
			return result;
		}

		public DocumentParameter GetDownloadResult()
		{
			var result = downloadedDocument;
			downloadedDocument = null;
			return result;
		}
	}
}
