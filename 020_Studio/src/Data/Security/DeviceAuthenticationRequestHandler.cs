/*
 * Lets device-connection code ask subscribers for device credentials through one shared handler. A
 * caller invokes GetPassword, GetUsernameAndPassword or GetUsernameAndPasswordCSEd3. Each packs
 * the device's login state into an event-args object, raises the matching event synchronously, and
 * reads back what the handler wrote into that object. The three event-args classes form a chain,
 * each adding prompt fields to the one before. Password, UserIndex and CurrentUsername are the
 * settable properties that carry the handler's answer back, and AuthenticationMode carries the
 * prompt or error state.
 */
using System;
using System.Collections.Generic;

namespace Studio.Data.Security
{
    public class DeviceAuthenticationRequestHandler
    {
        #region static singleton management
        /// <summary>
        /// The runtime runs this nested class's static initializer once, so Instance returns the
        /// same object to every caller, including concurrent first callers.
        /// </summary>
        private class SingletonCreator
        {
            internal static readonly DeviceAuthenticationRequestHandler Instance = new DeviceAuthenticationRequestHandler();
        }

        /// <summary>
        /// Private, so the instance held by SingletonCreator is the only one that can exist.
        /// </summary>
        private DeviceAuthenticationRequestHandler()
        {

        }

        public static DeviceAuthenticationRequestHandler Instance
        {
            get { return SingletonCreator.Instance; }
        }

        #endregion

        /// <summary>
        /// The answer a driver gives its bridge's login callback.
        /// </summary>
        public enum LogOnResult
        {
            Logon,
            Cancel
        }

        /// <summary>
        /// Distinct members take consecutive values from Init = 0 to PasswordChoiceRequest = 17.
        /// The names from Success to Fail_UserLocked are aliases that share those values:
        /// Fail_BadPassword equals Invalid (3), and Success and Password both equal Init (0). So
        /// ToString and switch cannot tell an alias from its target, and one switch cannot list
        /// both as cases.
        /// </summary>
        public enum AuthenticationMode
        {
            Init,
            OK,
            Insufficient,
            Invalid,
            InvalidCyberSecurity,
            BlockedTemporarilyCyberSecurity,
            UnknownError,
            InvalidUsername,
            NoSettings,
            BlockedPermanentlyCyberSecurity,
            UsernameAndPassword,
            UsernameAndPasswordWithWarning,
            PasswordOnlyError,
            PasswordOnlyWarning,
            PasswordOnlyBlocked,
            UsernameAndPasswordBlocked,
            RetrieveNewPassword,
            PasswordChoiceRequest,
            Success = Init,
            Password = Init,
            Fail_Authorization = Insufficient,
            Fail_BadPassword = Invalid,
            Fail_TooManyAttempts = InvalidCyberSecurity,
            Fail_UserBlockedPerBadCount = BlockedTemporarilyCyberSecurity,
            Fail_InvalidUser = InvalidUsername,
            Fail_UnableToLogin = NoSettings,
            Fail_UserLocked = BlockedPermanentlyCyberSecurity,
            // Error modes of the IEC 103 bridge's login prompt
            NoneAuthenticationMode = PasswordChoiceRequest + 1,
            /// <summary>
            /// NoneAuthenticationMode is pinned to PasswordChoiceRequest + 1 (18), so this member
            /// is 19. Without that explicit value, numbering would resume after the last alias,
            /// Fail_UserLocked (9), and these members would collide with UsernameAndPassword (10)
            /// and the members after it.
            /// </summary>
            EncryptionAlgorithmCouldNotBeFoundErrorMode,
            UsernameNotProvidedErrorMode,
            AccountPasswordNotActivatedErrorMode,
            WrongUsernameOrPasswordErrorMode,
            AccountLockedErrorMode,
            AccountExpiredErrorMode,
            OperationFailedErrorMode,
            TemporaryAccountIsDisabledErrorMode,
            // Error modes of the login of the IEC 103 driver's IEC 61850 bank switch
            cbnoError,
            cbinvalidUsername,
            cbinvalidPassword,
            cbuserLocked,
            cbpasswordExpired,
            cbdefaultPassword,
            cbinvalidError,
            cbtunnelClosed
        }

        /// <summary>
        /// Each handler returns a bool that the Get methods pass back to their caller. With several
        /// subscribers, invoking the event runs them all in order and yields only the last one's
        /// return value. They all share one args object, so a later handler can overwrite an
        /// earlier handler's Password.
        /// </summary>
        public event PasswordRequiredCSEd1Delegate PasswordRequiredCSEd1;
        public event UsernameAndPasswordRequiredCSEd2Delegate UsernameAndPasswordRequiredCSEd2;
        public event UsernameAndPasswordRequiredCSEd3Delegate UsernameAndPasswordRequiredCSEd3;

        public delegate bool PasswordRequiredCSEd1Delegate(object sender, PasswordEventArgs e);
        public delegate bool UsernameAndPasswordRequiredCSEd2Delegate(object sender, UsernameAndPasswordEventArgs e);
        public delegate bool UsernameAndPasswordRequiredCSEd3Delegate(object sender, UsernameAndPasswordCSEd3EventArgs e);

        /// <summary>
        /// Raises PasswordRequiredCSEd1 with the given prompt state and defaults for the extended
        /// fields: authMode, failedLoginCnt and signatureKeysSupport 0, empty last-login strings,
        /// configDisabled false and defaultPasswordAllowed true. It then returns the handler's
        /// bool. The out password is whatever the handler put in Password, with null turned into
        /// string.Empty, so a true result can still come with an empty password.
        /// </summary>
        public bool GetPassword(AuthenticationMode authenticationMode, bool isCyberSecurity, int blockedMinutes, int remainingTries,
            out string password, int maxPasswordLength, Dictionary<string, string> deviceData)
        {
            // Throws ArgumentException before building the args when no handler is subscribed,
            // instead of invoking a null delegate.
            if (this.PasswordRequiredCSEd1 == null)
            {
                throw new ArgumentException("ConnectionUtil.DevicePasswordCallbackContainer.passwordRequired event not set");
            }

            PasswordEventArgs devicePasswordArgs = 
                new PasswordEventArgs(authenticationMode, deviceData, isCyberSecurity, maxPasswordLength, blockedMinutes, remainingTries,0,0,"","",false,true,0);
            bool gotPassword = PasswordRequiredCSEd1(this, devicePasswordArgs);
            // Both branches return gotPassword; only the out value differs.
            if (!string.IsNullOrEmpty(devicePasswordArgs.Password))
			{
                password = devicePasswordArgs.Password;
                return gotPassword;
			}
            else
            {
                password = string.Empty;
                return gotPassword;
            }
		}

        /// <summary>
        /// Same exchange as GetPassword for devices offering a list of usernames, except that the
        /// args always report IsCyberSecurity as true. The handler's UserIndex is written back to
        /// currentUserIndex. For example, with users {"a","b"}, index 0 and a handler that sets
        /// UserIndex to 1, the caller's index becomes 1 and password holds the handler's entry.
        /// </summary>
        public bool GetUsernameAndPassword(AuthenticationMode passwordMode, int blockedMinutes,
        int remainingTries, List<string> availableUsernames, ref int currentUserIndex, out string password, int maxPasswordLength,
        Dictionary<string, string> deviceData)
        {
            // availableUsernames must not be null, because ToArray is called on it; the array copy
            // keeps handler edits out of the caller's list.
            UsernameAndPasswordEventArgs e = new UsernameAndPasswordEventArgs(passwordMode, deviceData, maxPasswordLength, availableUsernames.ToArray(), currentUserIndex, blockedMinutes, remainingTries, 0,0,"","",false,true,0);
            // No subscriber check is made here, so a handler must be subscribed to
            // UsernameAndPasswordRequiredCSEd2 first. Otherwise invoking the null event throws
            // NullReferenceException.
            bool gotUsernameAndPassword = this.UsernameAndPasswordRequiredCSEd2(this, e);
            if (!string.IsNullOrEmpty(e.Password))
            {
                password = e.Password;
            }
            else
            {
                password = string.Empty;
            }

            // Copied back whatever bool the handler returned, so a handler that answers false can
            // still change the caller's index.
            currentUserIndex = e.UserIndex;
            return gotUsernameAndPassword;
        }
        /// <summary>
        /// This function is called only for CSEd3 devices
        /// </summary>
        public bool GetUsernameAndPasswordCSEd3(AuthenticationMode passwordMode, int blockedMinutes,int remainingTries, List<string> availableUsernames, ref string currentUsername, int maxCurrentUsernameLength, out string password, int maxPasswordLength, Dictionary<string, string> deviceData,
            int authMode, int failedLoginCnt, string lastSuccessfulLogin, string lastUnsuccessfulLogin,
            bool configDisabled, bool defaultPasswordAllowed, int signatureKeysSupport)
        {
            // Here the chosen user travels by name: currentUsername goes in, and the handler's
            // CurrentUsername comes back through the ref parameter. The extended login fields
            // (authMode, failed-login count, last logins, configDisabled, defaultPasswordAllowed,
            // signatureKeysSupport) reach the handler as given.
            UsernameAndPasswordCSEd3EventArgs e = new UsernameAndPasswordCSEd3EventArgs(passwordMode,deviceData,maxPasswordLength,availableUsernames.ToArray(),currentUsername, maxCurrentUsernameLength, blockedMinutes,remainingTries, authMode, failedLoginCnt, lastSuccessfulLogin, lastUnsuccessfulLogin, configDisabled, defaultPasswordAllowed, signatureKeysSupport);
            // Also raised without a subscriber check, so UsernameAndPasswordRequiredCSEd3 needs a
            // handler before this call.
            bool gotUsernameAndPassword = this.UsernameAndPasswordRequiredCSEd3(this, e);
            if (!string.IsNullOrEmpty(e.Password))
            {
                password = e.Password;
            }
            else
            {
                password = string.Empty;
            }

            // Written back regardless of the handler's bool, so a false answer can still change
            // the caller's username.
            currentUsername = e.CurrentUsername;
            authMode = e.AuthMode;

            return gotUsernameAndPassword;
        }
    }

    /// <summary>
    /// Carries one prompt's device state to a handler. All fields are set once in the constructor
    /// and exposed read-only. Password starts null and is the only settable property here; it is
    /// how the handler returns its answer.
    /// </summary>
    public class PasswordEventArgs : EventArgs
    {
        private DeviceAuthenticationRequestHandler.AuthenticationMode authentMode;
        private bool isCyberSecurity;
        private int blockedMinutes;
        private int remainingAttempts;
        private int maxPasswordLength;
        /// <summary>
        /// Holds the caller's dictionary reference as passed, so a handler that edits DeviceData
        /// edits the caller's dictionary.
        /// </summary>
        private Dictionary<string, string> deviceData;

        //Extended CSEd : Authentication Mode Parameters
        private int authMode;
        private string lastSuccessfulLogin;
	    private string lastFailedLogin;
	    private int failedLoginCnt;
        private bool configDisabled;
        private bool defaultPasswordAllowed;
        private int signatureKeysSupport;

        public DeviceAuthenticationRequestHandler.AuthenticationMode AuthentMode
        {
            get { return this.authentMode; }
        }
        public bool IsCyberSecurity
        {
            get { return isCyberSecurity; }
        }
        public int BlockedMinutes
        {
            get { return blockedMinutes; }
        }
        public int RemainingAttempts
        {
            get { return remainingAttempts; }
        }
        public int MaxPasswordLength
        {
            get { return maxPasswordLength; }
        }
        public string Password
        {
            get;
            set;
        }
        public Dictionary<string,string> DeviceData
        {
            get { return deviceData; }
        }
        public int AuthMode
        {
            get { return authMode; }
        }
        public string LastSuccessfulLogin
        {
            get { return lastSuccessfulLogin; }
        }
        public string LastFailedLogin
        {
            get { return lastFailedLogin; }
        }
        public int FailedLoginCnt
        {
            get { return failedLoginCnt; }
        }
        public bool ConfigDisabled
        {
            get { return configDisabled; }
        }
        public bool DefaultPasswordAllowed
        {
            get { return defaultPasswordAllowed; }
        }
        public int SignatureKeysSupport
        {
            get { return signatureKeysSupport; }
        }

        public PasswordEventArgs(DeviceAuthenticationRequestHandler.AuthenticationMode authenticationMode, Dictionary<string, string> deviceData, bool isCyberSecurity,
            int maxPasswordLength,int blockedMinutes, int remainingTries, int authMode, int failedLoginCnt, string lastSuccessfulLogin, string lastFailedLogin,
            bool configDisabled, bool defaultPasswordAllowed, int signatureKeysSupport)
        {
            this.authentMode = authenticationMode;
            this.deviceData = deviceData;
            this.isCyberSecurity = isCyberSecurity;
            this.maxPasswordLength = maxPasswordLength;

            this.blockedMinutes = blockedMinutes;
            this.remainingAttempts = remainingTries;

            this.authMode = authMode;
            this.failedLoginCnt = failedLoginCnt;
            this.lastSuccessfulLogin = lastSuccessfulLogin;
            this.lastFailedLogin = lastFailedLogin;
            this.configDisabled = configDisabled;
            this.defaultPasswordAllowed = defaultPasswordAllowed;
            this.signatureKeysSupport = signatureKeysSupport;
        }
    }

    /// <summary>
    /// Adds the username list and a settable UserIndex for the handler's choice. Its constructor
    /// passes isCyberSecurity as true to the base, so every username prompt reports IsCyberSecurity
    /// as true.
    /// </summary>
    public class UsernameAndPasswordEventArgs : PasswordEventArgs
    {
        protected string[] mAvailableUsernames;
        public int UserIndex { get; set; }
        public string[] AvailableUsernames
        {
            get { return mAvailableUsernames; }
        }

        public UsernameAndPasswordEventArgs(DeviceAuthenticationRequestHandler.AuthenticationMode authenticationMode, Dictionary<string, string> deviceData,
            int maxPasswordLength, string[] availableUsernames, int currentUserIndex,
            int blockedMinutes, int remainingTries, int authMode, int failedLoginCnt, string lastSuccessfulLogin, string lastFailedLogin, bool configDisabled, bool defaultPasswordAllowed, int signatureKeysSupport)
            : base(authenticationMode, deviceData, true, maxPasswordLength,
            blockedMinutes, remainingTries, authMode, failedLoginCnt, lastSuccessfulLogin,
            lastFailedLogin, configDisabled, defaultPasswordAllowed, signatureKeysSupport)
		{
			mAvailableUsernames = availableUsernames;
			UserIndex = currentUserIndex;
        }
    }

    /// <summary>
    /// Identifies the user by name through the settable CurrentUsername and passes UserIndex 0 to
    /// the base, so for these prompts UserIndex does not reflect the chosen user.
    /// </summary>
    public class UsernameAndPasswordCSEd3EventArgs : UsernameAndPasswordEventArgs
    {
        public string CurrentUsername { get; set; }
        public int MaxUsernameLenght { get; set; }

        public UsernameAndPasswordCSEd3EventArgs(DeviceAuthenticationRequestHandler.AuthenticationMode authenticationMode, Dictionary<string, string> deviceData,
            int maxPasswordLength, string[] availableUsernames, string currentUsername, int maxUsernameLenght,
            int blockedMinutes, int remainingTries, int authMode, int failedLoginCnt, string lastSuccessfulLogin, string lastFailedLogin,
            bool configDisabled, bool defaultPasswordAllowed, int signatureKeysSupport)
            : base(authenticationMode, deviceData, maxPasswordLength, availableUsernames, 0, blockedMinutes, remainingTries, authMode, failedLoginCnt, lastSuccessfulLogin, lastFailedLogin, configDisabled, defaultPasswordAllowed, signatureKeysSupport)
        {
            this.CurrentUsername = currentUsername; ;
            this.MaxUsernameLenght = maxUsernameLenght;
        }
    }
}
