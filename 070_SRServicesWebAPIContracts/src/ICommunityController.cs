using SR.Services.WebAPI.Contracts.Data;
using System.Collections.Generic;

namespace SR.Services.WebAPI.Contracts
{
    /// <summary>
    /// Manages the communities.
    /// </summary>
    public interface ICommunityController
    {
        /// <summary>
        ///     Creates a new <see cref="CommunityResult">community</see> and associates the connected user as manager.
        /// </summary>
        /// <param name="name">Name of the community.</param>
        /// <returns>Id of the <see cref="CommunityResult">community</see>.</returns>
        CommunityResult Create(string name);

        /// <summary>
        ///     Deletes the <see cref="CommunityResult">community</see>.
        /// </summary>
        /// <param name="id">The community id.</param>
        void Delete(string id);

        /// <summary>
        ///     Gives access to the <see cref="CommunityResult">community</see> to a user.
        /// </summary>
        /// <param name="id">The community id.</param>
        /// <param name="parameter">The parameters associated to the GrantAccess function <see cref="CommunityAssociationParameter"/></param>
        void GrantAccess(string id, CommunityAssociationParameter parameter);

        /// <summary>
        ///     Gives access to the <see cref="CommunityResult">community</see> to a list of user.
        /// </summary>
        /// <param name="id">The community id.</param>
        /// <param name="parameters">The parameters associated to the GrantAccess function <see cref="IEnumerable{CommunityAssociationParameter}" /></param>
        void GrantAccessForMultipleUsers(string id, IEnumerable<CommunityAssociationParameter> parameters);

        /// <summary>
        ///     The current users leaves the <see cref="CommunityResult">community</see>.
        /// </summary>
        /// <param name="id">The community id.</param>
        void Leave(string id);

        /// <summary>
        ///     Removes a user from the <see cref="CommunityResult">community</see>.
        /// </summary>
        /// <param name="id">The community id.</param>
        /// <param name="login">The user login.</param>
        void RemoveUser(string id, string login);

        /// <summary>
        ///     Transfers the <see cref="CommunityResult">community</see> ownership to a user.
        /// </summary>
        /// <param name="id">The community id.</param>
        /// <param name="login">User login.</param>
        void Transfer(string id, string login);

        /// <summary>
        ///     Gets the User details of a <see cref="CommunityResult">community</see>.
        /// </summary>
        /// <param name="id">The community id.</param>
        /// <returns>The <see cref="CommunityWithUsersResult">community with its users</see>.</returns>
        CommunityWithUsersResult Users(string id);
    }
}
