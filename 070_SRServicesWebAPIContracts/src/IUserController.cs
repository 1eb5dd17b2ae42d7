using SR.Services.WebAPI.Contracts.Data;

namespace SR.Services.WebAPI.Contracts
{
    /// <summary>
    /// Every method acts on the user tied to the current request. GetIncentiveInformation may
    /// return null.
    /// </summary>
    public interface IUserController
    {
        /// <summary>
        /// Accept the SLA (Service Level Agreement) for the active user.
        /// </summary>
        /// <returns>The content of the confirmation page</returns>
        string AcceptSla();

        /// <summary>
        /// Gets the security incentive information for the active user.
        /// </summary>
        /// <returns>Null or an instance of the <see cref="UserRegistrationDetails">UserRegistrationInformation</see>.</returns>
        UserRegistrationDetails GetIncentiveInformation();

        /// <summary>
        /// Gets user account information.
        /// </summary>
        /// <returns>An instance of a <see cref="UserResult">user</see> information.</returns>
        UserResult Get();

        /// <summary>
        /// Gets the currently connected user communities.
        /// </summary>
        /// <returns>An instance of <see cref="UserWithCommunitiesResult" /> class.</returns>
        UserWithCommunitiesResult Communities();
    }
}
