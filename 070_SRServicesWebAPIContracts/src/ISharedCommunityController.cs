using SR.Services.WebAPI.Contracts.Data;

namespace SR.Services.WebAPI.Contracts
{
    /// <summary>
    /// A shared community groups other communities. Create requires an initial community id, and it
    /// makes the calling user the manager. Users returns the members through the same result shape
    /// that regular communities use.
    /// </summary>
    public interface ISharedCommunityController
    {
        /// <summary>
        /// Adds a community in a shared community.
        /// </summary>
        /// <param name="sharedCommunityId">The shared community id.</param>
        /// <param name="communityId">The community id to add.</param>
        void AddCommunity(string sharedCommunityId, string communityId);

        /// <summary>
        /// Creates a new <see cref="CommunityResult">shared community</see> and associates the connected user as manager.
        /// </summary>
        /// <param name="name">Name of the shared community.</param>
        /// <param name="communityId">Community id to add to the create shared community.</param>
        /// <returns>Id of the <see cref="CommunityResult">shared community</see>.</returns>
        CommunityResult Create(string name, string communityId);

        /// <summary>
        /// Deletes the shared community.
        /// </summary>
        /// <param name="id">The shared community id.</param>
        void Delete(string id);

        /// <summary>
        /// Removes a community in a shared community.
        /// </summary>
        /// <param name="sharedCommunityId">The shared community id.</param>
        /// <param name="communityId">Community id to remove to the shared community.</param>
        void RemoveCommunity(string sharedCommunityId, string communityId);

        /// <summary>
        ///     Gets the User and the Communities details of a <see cref="CommunityResult">shared community</see>.
        /// </summary>
        /// <param name="id">The shared community id.</param>
        /// <returns><see cref="CommunityWithUsersResult">Shared communities</see></returns>
        CommunityWithUsersResult Users(string id);
    }
}
