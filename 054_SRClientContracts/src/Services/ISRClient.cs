/*
 * Defines what the client exposes. Login with a password or an SSO token returns an APILoginScope,
 * and SetAccessToken accepts a token directly. One property per controller area gives access to
 * the web API. Attachment holds documents queued for upload and the last downloaded document.
 */
using SR.Client.Contracts.Utils;
using SR.Services.WebAPI.Contracts;
using SR.Services.WebAPI.Data;

namespace SR.Client.Contracts.Services
{
	public interface ISRClient
	{
		SRApplicationEnum Originator { get; set; }

		APILoginScope Login(string login, string password);

		APILoginScope LoginSso(string token);

		void SetAccessToken(string token);

		SrAttachment Attachment { get; }
		IAuthController AuthController { get; }
		IBomController BomController { get; }
		IBookMarkController BookMarkController { get; }
		ICommunityController CommunityController { get; }
		IDocumentController DocumentController { get; }
		IPreferenceController PreferenceController { get; }
		IProductController ProductController { get; }
		IProductHierarchyController ProductHierarchyController { get; }
		ISharedCommunityController SharedCommunityController { get; }
		ISRController SrController { get; }
		IUserController UserController { get; }
	}
}
