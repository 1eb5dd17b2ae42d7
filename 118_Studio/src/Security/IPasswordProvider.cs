/*
 * Declares read and write access to a stored password hash and its version string, with a storage
 * validity flag and first-access check.
 */
namespace Studio.Security
{
    public interface IPasswordProvider
    {
        #region Properties

        bool PasswordHashStorageIsValid { get; }
        
        #endregion

        #region Functions

        string ReadPasswordHash();

        string ReadVersion();

        void SavePasswordHash(string hash, bool withVersion);

        bool CheckIfPasswordStorageIsAccessedForTheFirstTime();

        #endregion
    }
}
