/*
 * Checks and changes a single application password through an IPasswordProvider, storing only
 * hashes produced by PasswordTools. A hash of a single space stands for "password disabled".
 * WindowsSerialUsed is recomputed inside IsPasswordEnable and OverwritePassword, and it selects
 * the hashing mode. ValidPassword and ChangePassword therefore query IsPasswordEnable before
 * hashing so both use the current mode. Save calls pass the current version state so the file
 * layout is kept.
 */
using System;
using System.Windows.Forms;
using System.Security.AccessControl;
using System.Security.Principal;
using Melrovex.Common;

namespace Studio.Security
{
    public class PasswordManager : IPasswordManager
    {
        /// <summary>
        /// Hashing this value gives the stored hash that marks the password as disabled.
        /// </summary>
        private const string mBlankPassword = " ";

        private IPasswordProvider mPasswordProvider;
        public IPasswordProvider PasswordProvider
        {
            get { return mPasswordProvider; }
        }

        public bool WindowsSerialUsed { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="PasswordManager"/> class.
        /// </summary>
        public PasswordManager()
        {
            mPasswordProvider = new FilePasswordProvider();
        }

        public PasswordManager(IPasswordProvider passwordProvider)
        {
            mPasswordProvider = passwordProvider;
            WindowsSerialUsed = false;
        }

        public bool IsPasswordEnable
        {
            get
            {
                // A getter with a side effect: for example, on Windows Server 2008 or later with a
                // version line present, WindowsSerialUsed becomes false, and in every other case
                // it becomes true.
                WindowsSerialUsed = !PasswordTools.IsWinServer2008OrHigher || !IsVersionPresent;

                if (PasswordProvider == null)
                    return true;

                // Computed after WindowsSerialUsed is refreshed so both hashes come from the same
                // mode; a missing or unreadable file makes ReadPasswordHash throw here.
                var blankPasswordHash = PasswordTools.ComputeHashWithWindowsId(mBlankPassword, WindowsSerialUsed);
                var passwordHash = PasswordProvider.ReadPasswordHash();

                return !blankPasswordHash.Equals(passwordHash);
            }
        }

        public void ChangePassword(string newPassword, string oldPassword)
        {
            if (PasswordProvider == null)
                return;

            // When the password is disabled, ValidPassword accepts any oldPassword, so the
            // branches below decide what happens.
            if (!ValidPassword(oldPassword))
                throw new IncorrectPasswordException("Wrong oldPassword");


            string passwordHash = PasswordProvider.ReadPasswordHash();

            bool oldPasswordIsEmpty = string.IsNullOrEmpty(oldPassword);
            bool newPasswordIsEmpty = string.IsNullOrEmpty(newPassword);

            try
            {
                bool versionIsPresent = IsVersionPresent;
                // Setting a first password needs an empty oldPassword while disabled; a non-empty
                // old password in that state reaches the final else and throws.
                if (oldPasswordIsEmpty && !IsPasswordEnable)
                {
                    PasswordProvider.SavePasswordHash(PasswordTools.ComputeHashWithWindowsId(newPassword, WindowsSerialUsed), versionIsPresent);
                }
                else if (!newPasswordIsEmpty && !oldPasswordIsEmpty && IsPasswordEnable)
                {
                    string oldPasswordHash = PasswordTools.ComputeHashWithWindowsId(oldPassword, WindowsSerialUsed);
                    if (!passwordHash.Equals(oldPasswordHash))
                        throw new IncorrectPasswordException("Password hashes are not equal");

                    PasswordProvider.SavePasswordHash(PasswordTools.ComputeHashWithWindowsId(newPassword, WindowsSerialUsed), versionIsPresent);
                }
                else if (newPasswordIsEmpty && !oldPasswordIsEmpty && IsPasswordEnable)
                {
                    string oldPasswordHash = PasswordTools.ComputeHashWithWindowsId(oldPassword, WindowsSerialUsed);
                    if (!PasswordProvider.ReadPasswordHash().Equals(oldPasswordHash))
                        throw new IncorrectPasswordException("Password hashes are not equal");
                    // An empty new password resets the stored hash to the blank marker, which
                    // turns the password off.
                    PasswordProvider.SavePasswordHash(PasswordTools.ComputeHashWithWindowsId(mBlankPassword, WindowsSerialUsed), versionIsPresent);
                }
                else
                    throw new IncorrectPasswordException("Password hashes are not equal");
                    
            }
            catch
            {
                throw;
            }
        }

        
        public bool ValidPassword(string password)
        {
            if (PasswordProvider == null)
                return false;

            // While the password is disabled, any input, including null, is accepted.
            if (!IsPasswordEnable)
                return true;

            if (!PasswordProvider.PasswordHashStorageIsValid)
                return false;

            string passwordHash = PasswordTools.ComputeHashWithWindowsId(password, WindowsSerialUsed);

            string savedPasswordHash = string.Empty;
            try
            {
                savedPasswordHash = PasswordProvider.ReadPasswordHash();
            }
            catch (FilePasswordProviderException)
            {
                throw;
            }
            
            // Hashed with the mode IsPasswordEnable just set, so the comparison matches how the
            // stored hash was written.
            return passwordHash.Equals(savedPasswordHash);
        }

        public bool IsValid
        {
            get { return (PasswordProvider != null) && PasswordProvider.PasswordHashStorageIsValid; }
        }


        public void OverwritePassword(string password)
        {
            // The mode depends only on the OS here, and the version line is written exactly when
            // WindowsSerialUsed is false, so IsPasswordEnable later derives the same mode from the
            // file.
            WindowsSerialUsed = !PasswordTools.IsWinServer2008OrHigher;

            var passwordHash = PasswordTools.ComputeHashWithWindowsId(password, WindowsSerialUsed);
            mPasswordProvider.SavePasswordHash(passwordHash, !WindowsSerialUsed);

        }

        public bool CheckIfPasswordStorageIsAccessedForTheFirstTime()
        {
            return mPasswordProvider.CheckIfPasswordStorageIsAccessedForTheFirstTime();
        }

        public bool IsVersionPresent
        {
            get
            {
                if (PasswordProvider == null)
                    return true;

                // A null provider counts as having a version; otherwise any non-empty version line
                // counts, and read errors propagate as provider exceptions.
                return !string.IsNullOrEmpty(PasswordProvider.ReadVersion());
            }
        }

    }
}
