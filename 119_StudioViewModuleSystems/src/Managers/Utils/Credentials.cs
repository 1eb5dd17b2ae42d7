using System;

namespace Studio.View.Module.Systems.Managers.Utils
{
    /// <summary>
    /// The login form fills in only Login and Password, while ServerName is what the worker
    /// receives to name the location that needs them.
    /// </summary>
    public class Credentials
    {
        /// <summary>
        /// Gets or sets name (or path).
        /// </summary>
        public string ServerName { get; set; }

        /// <summary>
        /// Gets or sets login name of current user.
        /// </summary>
        public string Login { get; set; }

        /// <summary>
        /// Gets or sets password for current user.
        /// </summary>
        public string Password { get; set; }
    }
    public class CredentialsEventArgs : EventArgs
    {
        /// <summary>
        /// Gets or sets credentials.
        /// </summary>
        public Credentials Credentials { get; set; }
    }
}
