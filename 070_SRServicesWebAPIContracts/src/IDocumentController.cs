using SR.Services.WebAPI.Contracts.Data;
using System.Collections.Generic;
using System.Net.Http;

namespace SR.Services.WebAPI.Contracts
{
    /// <summary>
    /// Document endpoints. Documents are addressed by product reference and serial number, or by
    /// document id. Upload-style methods such as Post, Put, UploadLargeFiles and UpdateLargeFiles
    /// take no file argument, so the file must come from the HTTP request itself. Post and
    /// UploadLargeFiles return a sequence of ids, so one call can create several documents.
    /// GetDocumentsByTags matches any tag when operatorOr is true and all tags when it is false.
    /// For example, the tags a and b with operatorOr set to false only return documents tagged with
    /// both. The Get, Compare, DownloadDocuments and DownloadVersion methods return the raw
    /// HttpResponseMessage, so headers such as Safe-Repository-DownloadName travel on that
    /// response. ShareDocument, ShareDocuments and StopSharingDocumentWithCommunities take lists.
    /// StopSharingDocument removes a single community link.
    /// </summary>
    public interface IDocumentController
    {
        /// <summary>
        ///     Gets the associated communities of a <see cref="DocumentResult">document</see>.
        /// </summary>
        /// <param name="id">The document id.</param>
        /// <returns>The list of the <see cref="CommunityResult">community</see> names hosting this  <see cref="DocumentResult">document</see>.</returns>
        IEnumerable<string> Communities(string id);

        /// <summary>
        ///     Gets a version document comparison  link.
        /// </summary>
        /// <param name="firstDocId">The document to compare id.</param>
        /// <param name="secondDocId">The document to compare with id.</param>
        /// <returns>Link Document.</returns>
        HttpResponseMessage Compare(string firstDocId, string secondDocId);

        /// <summary>
        ///     Deletes the <see cref="DocumentResult">document</see>.
        /// </summary>
        /// <param name="id">The document id.</param>
        void Delete(string id);

        /// <summary>
        ///     Modifies the Description of a <see cref="DocumentResult">document</see>.
        /// </summary>
        /// <param name="id">The document id.</param>
        /// <param name="description">The new the Description of the <see cref="DocumentResult">document</see>.</param>
        void Description(string id, string description);

        /// <summary>
        ///     Gets the description of a <paramref name="id">document</paramref>.
        /// </summary>
        /// <param name="id">The document id.</param>
        /// <returns>A <see cref="DocumentResult">document details.</see></returns>
        DocumentDetailsResult Details(string id);

        /// <summary>
        ///     Generates a download link for the <paramref name="documentIds">documents</paramref>.
        /// </summary>
        /// <param name="documentIds">List of document ids.</param>
        /// <returns>Link document.</returns>
        HttpResponseMessage DownloadDocuments(IEnumerable<string> documentIds);

        /// <summary>
        ///     Generates a download link for the <paramref name="versionId">document version</paramref>.
        /// </summary>
        /// <param name="versionId">The document version id.</param>
        /// <returns>Link document.</returns>
        HttpResponseMessage DownloadVersion(string versionId);

        /// <summary>
        ///     Generates a download link for the <paramref name="id">document</paramref>.
        /// </summary>
        /// <param name="id">The document id.</param>
        /// <returns>Link document.</returns>
        HttpResponseMessage Get(string id);

        /// <summary>
        ///     Lists the documents containing at least all the
        ///     <paramref name="tags">tags</paramref> or at least one of them if <paramref name="operatorOr">operator</paramref>
        ///     is true.
        /// </summary>
        /// <param name="productRef">Product reference.</param>
        /// <param name="target">Documents target.</param>
        /// <param name="tags">Tags labels.</param>
        /// <param name="operatorOr">Tells if we want documents containing the 'OR' or 'AND' operator.</param>
        /// <param name="productSerialNumber"> Product serial number.</param>
        /// <returns>Documents corresponding to a list of tags.</returns>
        IEnumerable<DocumentResult> GetDocumentsByTags(string productRef, DocumentTarget target, string[] tags,
            bool operatorOr = true, string productSerialNumber = null);

        /// <summary>
        ///     Gets the documents associated to a product.
        /// </summary>
        /// <param name="productRef">Product reference.</param>
        /// <param name="productSerialNumber"> Product serial number.</param>
        /// <param name="target">Documents target.</param>
        /// <param name="repositoryType">Repository in which user wants to lookup.</param>
        /// <param name="locale">ISO Locale</param>
        /// <returns>Documents associated to a product.</returns>
        IEnumerable<DocumentResult> List(string productRef, string productSerialNumber, DocumentTarget target,
            DocumentRepository repositoryType, string locale);

        /// <summary>
        ///     Gets the documents associated to a product without any search in the generic repository.
        /// </summary>
        /// <param name="productRef">Product reference.</param>
        /// <param name="productSerialNumber"> Product serial number.</param>
        /// <param name="locale">ISO Locale</param>
        /// <returns>Documents associated to a product.</returns>
        IEnumerable<DocumentResult> ListSpecific(string productRef, string productSerialNumber, string locale);

        /// <summary>
        ///     Adds a <see cref="DocumentResult">document</see> for <paramref name="productRef">product</paramref>.
        /// </summary>
        /// <param name="productRef">Product reference.</param>
        /// <param name="productSerialNumber"> Product serial number.</param>
        /// <param name="target">Documents target.</param>
        /// <param name="tags">Tags labels.</param>
        /// <param name="description">The document description.</param>
        /// <returns>The id of the new <see cref="DocumentResult">document</see>.</returns>
        IEnumerable<string> Post(string productRef, string productSerialNumber, DocumentTarget target, string[] tags,
            string description = null);

        /// <summary>
        ///     Updates the document.
        /// </summary>
        /// <param name="id">The document id.</param>
        /// <param name="versionType">Document version type.</param>
        /// <param name="comments">Document version comment.</param>
        /// <returns>True if document is correctly updated.</returns>
        bool Put(string id, DocumentVersionType versionType = DocumentVersionType.Major, string comments = null);

        /// <summary>
        ///     Gets the documents tags.
        /// </summary>
        /// <param name="id">The document id.</param>
        /// <returns>The list of Tags of the <see cref="DocumentResult">document</see>.</returns>
        IEnumerable<string> Tags(string id);

        /// <summary>
        ///     Modifies a <see cref="DocumentResult">document</see> tags.
        /// </summary>
        /// <param name="id">The document id.</param>
        /// <param name="tags">The new the Tags of the <see cref="DocumentResult">document</see>.</param>
        /// <returns>True if the tags correctly updated.</returns>
        bool Tags(string id, string[] tags);

        /// <summary>
        ///     Adds a new version to the <paramref name="id">document</paramref>.
        /// </summary>
        /// <param name="id">The document id.</param>
        /// <param name="versionType">Document version type.</param>
        /// <param name="comments">Document version comment.</param>
        /// <returns>True if document is correctly updated.</returns>
        bool UpdateLargeFiles(string id, DocumentVersionType versionType, string comments = null);

        /// <summary>
        ///     Adds a <see cref="DocumentResult">document</see> for <paramref name="productRef">product</paramref>.
        /// </summary>
        /// <param name="productRef">Product reference.</param>
        /// <param name="productSerialNumber">Product serial number.</param>
        /// <param name="target">Documents target.</param>
        /// <param name="tags">Tags labels.</param>
        /// <param name="description">The document description.</param>
        /// <returns>The id of the new <see cref="DocumentResult">document</see>.</returns>
        IEnumerable<string> UploadLargeFiles(string productRef, string productSerialNumber, DocumentTarget target,
            string[] tags, string description = null);

        /// <summary>
        ///     Gets all the versions of the <see cref="DocumentResult">document</see>.
        /// </summary>
        /// <param name="id">The document id.</param>
        /// <returns>A version list.</returns>
        IEnumerable<DocumentVersionResult> Versions(string id);

        /// <summary>
        ///     Shares the <see cref="DocumentResult">document</see> with <paramref name="communitiesId">communities</paramref>.
        /// </summary>
        /// <param name="documentId">The document to share id.</param>
        /// <param name="communitiesId">Specific list of community ids.</param>
        void ShareDocument(string documentId, string[] communitiesId);

        /// <summary>
        ///     Shares multiple documents with a list of communities.
        /// </summary>
        /// <param name="parameter">parameters for share documents</param>
        void ShareDocuments(CommunitySharingParameter parameter);

        /// <summary>
        ///     For a <paramref name="documentId">document</paramref> no longer shares it to the <paramref name="communityId">
        ///     specific community
        /// </paramref> .
        /// </summary>
        /// <param name="documentId">The document to no longer share id.</param>
        /// <param name="communityId">Specific community id.</param>
        void StopSharingDocument(string documentId, string communityId);

        /// <summary>
        ///     For a <paramref name="documentId">document</paramref> no longer share it to a list of
        ///     <paramref name="communitiesId">communities</paramref> .
        /// </summary>
        /// <param name="documentId">The document to no longer share id.</param>
        /// <param name="communitiesId">Specific list of community ids.</param>
        void StopSharingDocumentWithCommunities(string documentId, string[] communitiesId);
    }
}
