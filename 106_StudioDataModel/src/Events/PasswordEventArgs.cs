using System;

namespace Studio.Data.Model.Events
{
    /// <summary>
    /// Represents an PasswordEventArgs.
    /// </summary>
    public class PasswordEventArgs : EventArgs
    {
        /// <summary>
        /// Gets or sets a value indicating whether [canceled].
        /// </summary>
        /// <value><c>true</c> if [canceled]; otherwise, <c>false</c>.</value>
        public bool Canceled
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the password.
        /// </summary>
        /// <value>The password.</value>
        public string Password
        {
            get;
            set;
        }
        
        /// <summary>
        /// Gets the path.
        /// </summary>
        /// <value>The path.</value>
        public string Path
        {
            get;
            private set;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PasswordEventArgs"/> class.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <param name="password">The password.</param>
        public PasswordEventArgs(string path, string password)
        {
            // Password can be set by a handler. Path cannot be changed after construction.
            this.Path = path;
            this.Password = password;
        }
    }
}
