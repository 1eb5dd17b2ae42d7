/*
 * Wraps the document endpoints of the web API: listing, details, tags, sharing, versions, upload
 * and download. Upload methods (Post, Put, UploadLargeFiles, UpdateLargeFiles) pass
 * attachment.GetDocumentsToUpload() as the extra argument to ExecuteRequest. That attachment is
 * the shared SrAttachment supplied by SRClientDirect. Download methods go through DownloadData,
 * which wraps the raw bytes and status in an HttpResponseMessage. Query strings are built by
 * concatenation. Multi-value parameters come from GetParameterValueFromList, prefixed with "?"
 * when they start the query and "&" otherwise.
 */
using RestSharp;
using SR.Client.Contracts.Data;
using SR.Client.Contracts.Utils;
using SR.Services.WebAPI.Contracts;
using SR.Services.WebAPI.Contracts.Data;
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;

namespace SR.ClientAPI.Services
{
    [ControllerName("Document")]
    public class DocumentClient : BaseClient, IDocumentController
    {
        /// <summary>
        /// Same instance as SRClientDirect.Attachment; upload methods read it at call time, so
        /// whatever it holds then is what gets sent.
        /// </summary>
        readonly SrAttachment attachment;

        public DocumentClient(SafeRepositoryRestClient client, SrAttachment attachment)
            : base(client)
        {
            this.attachment = attachment;
        }

        public IEnumerable<string> Communities(string id)
        {
            var qry = GetServiceUrlWithId(id, "");
            var response = Client.ExecuteRequest(qry, null, Method.GET);
            return Client.GetResult<IEnumerable<string>>(response);
        }

        public HttpResponseMessage Compare(string firstDocId, string secondDocId)
        {
            // Uses BaseUrl with a fixed "/Compare" path; both ids are appended unencoded.
            var response = Client.ExecuteRequest(BaseUrl + "/Compare?firstDocId=" + firstDocId + "&secondDocId=" + secondDocId, null, Method.GET);

            var responseMessage = new HttpResponseMessage(response.StatusCode);
            // Unlike DownloadData, this copies the server's content type onto the returned
            // content.
            responseMessage.Content = new ByteArrayContent(response.RawBytes);
            responseMessage.Content.Headers.ContentType = new MediaTypeHeaderValue(response.ContentType);
            return responseMessage;
        }

        public void Delete(string id)
        {
            var qry = GetServiceUrlWithId(id);
            Client.ExecuteRequest(qry, null, Method.DELETE);
        }

        public void Description(string id, string description)
        {
            // The description is URL-encoded before it is added to the query.
            var qry = GetServiceUrlWithId(id) + "?description=" + WebUtility.UrlEncode(description);
            Client.ExecuteRequest(qry, null, Method.PUT);
        }

        public DocumentDetailsResult Details(string id)
        {
            var qry = GetServiceUrlWithId(id);
            var response = Client.ExecuteRequest(qry, null, Method.GET);
            return Client.GetResult<DocumentDetailsResult>(response);
        }

        public HttpResponseMessage DownloadDocuments(IEnumerable<string> documentIds)
        {
            // "?" because the id list is the whole query string.
            var qry = GetServiceUrl(GetParameterValueFromList("?", "documentIds", documentIds));            
            return DownloadData(qry);
        }

        public HttpResponseMessage DownloadVersion(string versionId)
        {
            var qry = GetServiceUrl("?versionId=" + versionId);
            return DownloadData(qry);
        }

        public HttpResponseMessage Get(string id)
        {
            var qry = GetServiceUrlWithId(id);
            return DownloadData(qry);
        }

        public IEnumerable<DocumentResult> GetDocumentsByTags(string productRef, DocumentTarget target, string[] tags, bool operatorOr = true, string productSerialNumber = null)
        {
            // Enums and bools are rendered by ToString, e.g. operatorOr true gives
            // "operatorOr=True"; a null productSerialNumber interpolates as empty, giving
            // "productSerialNumber=" before the "&tags" part.
            var relativePath = $"?productRef={productRef}&target={target.ToString()}&operatorOr={operatorOr.ToString()}&productSerialNumber={productSerialNumber}" +
                GetParameterValueFromList("&", "tags", tags);
            var response = Client.ExecuteRequest(GetServiceUrl(relativePath), null, Method.GET, new[] { HttpStatusCode.OK, HttpStatusCode.NotFound });

            // NotFound, or any other non-OK status that reaches here, yields an empty array
            // instead of deserializing.
            if (response.StatusCode != HttpStatusCode.OK)
                return new DocumentResult[0];
            else
                return Client.GetResult<IEnumerable<DocumentResult>>(response);
        }
        public IEnumerable<DocumentResult> List(string productRef, string productSerialNumber, DocumentTarget target, DocumentRepository repositoryType, string locale)
        {
            // Every parameter is always sent, even when empty; only the enums are converted, by
            // name.
            var relativePath = $"?productRef={productRef}&productSerialNumber={productSerialNumber}&target={target.ToString()}&repositoryType={repositoryType.ToString()}&locale={locale}";
            var response = Client.ExecuteRequest(GetServiceUrl(relativePath), null, Method.GET);           
            return Client.GetResult<IEnumerable<DocumentResult>>(response);
        }

        public IEnumerable<DocumentResult> ListSpecific(string productRef, string productSerialNumber, string locale)
        {
            var relativePath = $"?productRef={productRef}&productSerialNumber={productSerialNumber}&locale={locale}";
            var response = Client.ExecuteRequest(GetServiceUrl(relativePath), null, Method.GET);
            return Client.GetResult<IEnumerable<DocumentResult>>(response);
        }

        public IEnumerable<string> Post(string productRef, string productSerialNumber, DocumentTarget target, string[] tags, string description = null)
        {
            // string.Format renders target by its enum name, as ToString does elsewhere; tags use
            // "&" because the query is already open.
            var qry = string.Format("?productRef={0}&productSerialNumber={1}&target={2}{3}", productRef, productSerialNumber, target, GetParameterValueFromList("&", "tags", tags));
            // The description key is left out entirely when null, rather than sent empty.
            if(description != null)
            {
                qry = qry + "&description=" + WebUtility.UrlEncode(description);
            }

            // null is passed for the status-code list; the attachment's files are fetched at this
            // moment.
            var response = Client.ExecuteRequest(GetServiceUrl(qry), null, Method.POST, null, attachment.GetDocumentsToUpload());
            return Client.GetResult<IEnumerable<string>>(response);
        }

        public bool Put(string id, DocumentVersionType versionType, string comments = null)
        {
            // WebUtility.UrlEncode(null) returns null and string.Format renders null as empty, so
            // comments = null gives "…&comments=" with no value.
            var qry = string.Format("?versionType={0}&comments={1}", versionType, WebUtility.UrlEncode(comments));
            var response = Client.ExecuteRequest(GetServiceUrlWithId(id, qry), null, Method.PUT, null, attachment.GetDocumentsToUpload());
            return Client.GetResult<bool>(response);
        }

        public void ShareDocument(string documentId, string[] communitiesId)
        {
            // Same query shape and verb as StopSharingDocumentWithCommunities; both POST with no
            // body.
            var qry = "?documentId=" + documentId + GetParameterValueFromList("&", "communitiesId", communitiesId);
            Client.ExecuteRequest(GetServiceUrl(qry), null, Method.POST);
        }

        public void ShareDocuments(CommunitySharingParameter parameter)
        {
            // Sharing details travel in the request body rather than in the query.
            Client.ExecuteRequest(GetServiceUrl(""), parameter, Method.POST);
        }

        public void StopSharingDocument(string documentId, string communityId)
        {
            var qry = "?documentId=" + documentId + "&communityId=" + communityId;
            Client.ExecuteRequest(GetServiceUrl(qry), null, Method.POST);
        }

        public void StopSharingDocumentWithCommunities(string documentId, string[] communitiesId)
        {
            var qry = "?documentId=" + documentId + GetParameterValueFromList("&", "communitiesId", communitiesId);
            Client.ExecuteRequest(GetServiceUrl(qry), null, Method.POST);
        }

        public IEnumerable<string> Tags(string id)
        {
            // This overload reads tags with GET; the overload below replaces them with PUT and
            // returns a bool.
            var qry = GetServiceUrlWithId(id, "");
            var response = Client.ExecuteRequest(qry, null, Method.GET);
            return Client.GetResult<IEnumerable<string>>(response);
        }

        public bool Tags(string id, string[] tags)
        {
            // The id URL is built with an empty suffix, so the tag list starts the query with "?".
            var qry = GetServiceUrlWithId(id, "") + GetParameterValueFromList("?", "tags", tags);
            var response = Client.ExecuteRequest(qry, null, Method.PUT);
            return Client.GetResult<bool>(response);
        }

        public bool UpdateLargeFiles(string id, DocumentVersionType versionType, string comments = null)
        {
            // Same query as Put, built by concatenation; null comments again yields an empty
            // value.
            var qry = GetServiceUrlWithId(id, "?versionType=" + versionType.ToString() + "&comments=" + WebUtility.UrlEncode(comments));
            var response = Client.ExecuteRequest(qry, null, Method.PUT, null, attachment.GetDocumentsToUpload());
            return Client.GetResult<bool>(response);
        }

        public IEnumerable<string> UploadLargeFiles(string productRef, string productSerialNumber, DocumentTarget target, string[] tags, string description = null)
        {
            // Same URL shape as Post; the optional description is added after GetServiceUrl has
            // built the base.
            var qry = GetServiceUrl("?productRef=" + productRef + "&productSerialNumber=" + productSerialNumber + "&target=" + target.ToString() + GetParameterValueFromList("&", "tags", tags));

            if (description != null)
            {
                qry = qry + "&description=" + WebUtility.UrlEncode(description);
            }

            var response = Client.ExecuteRequest(qry, null, Method.POST, null, attachment.GetDocumentsToUpload());
            return Client.GetResult<IEnumerable<string>>(response);
        }

        public IEnumerable<DocumentVersionResult> Versions(string id)
        {
            var qry = GetServiceUrlWithId(id, "");
            var response = Client.ExecuteRequest(qry, null, Method.GET);
            return Client.GetResult<IEnumerable<DocumentVersionResult>>(response);
        }

        /// <summary>
        /// Shared by Get, DownloadVersion and DownloadDocuments. It copies the status code and raw
        /// bytes but sets no content type. ByteArrayContent throws ArgumentNullException if
        /// RawBytes is null.
        /// </summary>
        HttpResponseMessage DownloadData(string url)
        {
            var responseMessage = new HttpResponseMessage();
            var response = Client.ExecuteRequest(url, null, Method.GET);

            responseMessage.Content = new ByteArrayContent(response.RawBytes);
            responseMessage.StatusCode = response.StatusCode;
            return responseMessage;
        }
    }
}
