using SR.Services.WebAPI.Data;

namespace SR.Services.WebAPI.Contracts
{
    /// <summary>
    /// Manages the preferences of the active user.
    /// </summary>
    public interface IPreferenceController
    {
        /// <summary>
        /// Deletes the preferences of the active user.
        /// </summary>
        void Delete();

        /// <summary>
        /// Gets the preferences of the active user.
        /// </summary>
        /// <returns>User preferences.</returns>
        UserPreferenceResult Get();

        /// <summary>
        /// Saves the preferences of the active user.
        /// </summary>
        /// <param name="preference">New user preferences.</param>
        void Post(UserPreferenceResult preference);
    }
}
