/*
 * Declares password handling: validity and enablement flags, changing, checking or overwriting a
 * password, and first-access detection.
 */
namespace Studio.Security
{
    public interface IPasswordManager
    {
        #region Properties

        bool IsValid { get; }
        bool IsPasswordEnable { get; }

        #endregion

        #region Functions

        /// <summary>
        /// The new password comes first and the old password second, so callers must keep this
        /// order.
        /// </summary>
        void ChangePassword(string newPassword, string oldPassword);
        bool ValidPassword(string password);

        void OverwritePassword(string password);

        bool CheckIfPasswordStorageIsAccessedForTheFirstTime();

        /// <summary>
        /// These two flags report whether a version is present and whether the Windows serial is
        /// used.
        /// </summary>
        bool IsVersionPresent { get; }
        bool WindowsSerialUsed { get; }

        #endregion
    }
}
