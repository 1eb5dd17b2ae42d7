/*
 * HTTP header names shared by the caller and the service. The token travels in the standard
 * Authorization header.
 */
namespace SR.Services.WebAPI.Contracts.Data
{
    public class SafeRepositoryConst
    {
        public const string HttpHeaderDownloadDocumentName = "Safe-Repository-DownloadName";

        public const string HttpHeaderRequestAppId = "request-app-id";

        public const string HttpHeaderSafeRepositoryToken = "Authorization";
    }
}
