using Studio.Infrastructure;
using Studio.View.Library;
using System.Threading;
using Studio.Security;
using System.Security.AccessControl;
using System.Security.Principal;
using System;
using Studio.MsgBox;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace Studio.View.Panel.Options.Pages
{
    class PasswordPagePresenter : GenericPresenter<Studio.View.Library.IView>
    {

        /// <summary>
        /// The "Global\" prefix puts the mutex in the global kernel namespace. The lock is then
        /// shared by processes in every session, not only the current one.
        /// </summary>
        private const string PasswordPageAccessMutexName = "Global\\PasswordPageAccessMutex";
        private Mutex mPasswordPageAccessMutex;

        private IPasswordManager mPasswordManager;

        internal PasswordPagePresenter(Studio.View.Library.IView view)
            : base(view)
        {
        }

        #region Service Injection


        [ServiceInjection(typeof(IPasswordManager))]
        public IPasswordManager PasswordManager
        {
            get
            {
                return mPasswordManager;
            }
            set
            {
                mPasswordManager = value;
            }
        }
        #endregion Service Injection

        /// <summary>
        /// Set the password.
        /// </summary> 
        internal bool SetNewPassword(string oldPassword, string newPassword)
        {
            // Any failure yields false. Only an access-rights failure is shown to the user; all
            // other exceptions are silent.
            try
            {
                PasswordManager.ChangePassword(newPassword, oldPassword);
                return true;
            }
            catch (UnauthorizedAccessException)
            {
                // The message box is parented to the first open form of the application.
                StudioMessageBox.Show(
                            Application.OpenForms[0],
                            string.Format("{0}\n{1}\n\n{2}",
                                            LanguageResources.GetString("TortenorStudioWasUnableToPerformSecurityRelatedChecks"),
                                            LanguageResources.GetString("InsufficientAccessRightsToRetrieveOperatingSystemData"),
                                            LanguageResources.GetString("PleaseStartTortenorStudioWithHigherPrivileges")),
                            LanguageResources.GetString("Error"),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error);
                return false;
            }
            catch
            {
                return false;
            }
        }

        internal bool IsPasswordDisabled()
        {
            // This inverts the manager's flag, so true means password protection is off.
            return !PasswordManager.IsPasswordEnable;
        }
        internal bool IsNERCCompilant(string password)
        {
            return PasswordTools.IsNERCCompiled(password);
        }
        internal bool IsAllowedCharacter(Char c)
        {
            return PasswordTools.IsAllowedCharacter(c);
        }


        /// <summary>
        /// Lock the access to the page.
        /// </summary>
        /// <returns>true if the page can be changed.</returns>
        internal bool LockPasswordAccess()
        {
            // The handle is obtained once per presenter and reused on later calls.
            if (mPasswordPageAccessMutex == null)
            {
                // Opening first lets every process share the one mutex instead of each creating
                // its own.
                try
                {
                    //open an existing mutex
                    mPasswordPageAccessMutex = Mutex.OpenExisting(PasswordPageAccessMutexName);
                }
                catch (WaitHandleCannotBeOpenedException)
                {
                    //mutex does not exist so create a new one
                    mPasswordPageAccessMutex = new Mutex(false, PasswordPageAccessMutexName);

                    //Everybody can access the mutex
                    MutexAccessRule rule = new MutexAccessRule(new SecurityIdentifier(WellKnownSidType.WorldSid, null), MutexRights.FullControl, AccessControlType.Allow);
                    // Granting full control to Everyone lets processes running under other
                    // accounts open the mutex created here. Without it, OpenExisting in those
                    // processes could fail with UnauthorizedAccessException, which is not caught
                    // here.
                    MutexSecurity security = new MutexSecurity();
                    security.AddAccessRule(rule);
                    mPasswordPageAccessMutex.SetAccessControl(security);
                }

            }
            // A zero timeout makes this a test. It returns false at once while another holder owns
            // the mutex, instead of freezing the UI.
            try
            {
                //try to access the mutex, but don't block this instance by waiting infinitely
                return mPasswordPageAccessMutex.WaitOne(TimeSpan.Zero, false);
            }
            catch (AbandonedMutexException)
            {
                //The mutex was blocked by another instance that did not release it
                //The operation system has attributed it to this instance, so it's ok
                return true;
            }
        }

        /// <summary>
        /// Unlock the access to the page.
        /// </summary>
        internal void ReleasePasswordAccess()
        {
            // A null handle means no lock was ever attempted, so there is nothing to release.
            if (mPasswordPageAccessMutex != null)
            {
                // ReleaseMutex throws ApplicationException when the calling thread does not own
                // the mutex, for example after WaitOne returned false. That exception is
                // swallowed, so release can always be called when the page closes.
                try
                {
                   mPasswordPageAccessMutex.ReleaseMutex();
                }
                catch (System.ApplicationException)
                {
                    //the mutex is not owned by this instance
                }
            }
        }
    }
}
