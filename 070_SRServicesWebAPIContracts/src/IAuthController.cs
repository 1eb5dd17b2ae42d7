using SR.Services.WebAPI.Contracts.Data;

namespace SR.Services.WebAPI.Contracts
{
    /// <summary>
    /// Authentication endpoints. IsTokenActive reports an inactive token through the HTTP status
    /// code as well as its return value, so callers must check both.
    /// </summary>
    public interface IAuthController
    {
        /// <summary>
        ///     Get the GUID with an authorization code.
        /// </summary>
        /// <param name="authorizationCode">authorization code.</param>
        /// <returns>GUID.</returns>
        string Get(string authorizationCode);

        /// <summary>
        ///     Check if the current OAuth token is still active.
        /// </summary>
        /// <remarks>
        /// If token is inactive, a StatusCode<see cref="System.Net.HttpStatusCode.PreconditionFailed" /> will be set.
        /// </remarks>
        /// <returns>
        /// True if the token is active, false if it is not.
        /// </returns>
        bool IsTokenActive();

        /// <summary>
        /// Login the user.
        /// </summary>
        /// <param name="parameter">Parameters sent for login.</param>
        /// <returns>
        ///     Content of the login page.
        /// </returns>
        string Login(UserLoginParameter parameter);

        /// <summary>
        /// Login through SSO.
        /// </summary>
        /// <returns>
        ///     Content of the login page.
        /// </returns>
        string LoginSso();

        /// <summary>
        ///     Logout the user.
        /// </summary>
        object Logout();
    }
}
