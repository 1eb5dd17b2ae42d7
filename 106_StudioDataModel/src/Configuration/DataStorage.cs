using System;
using System.Linq;

namespace Studio.Data.Model.Configuration
{
    /// <summary>
    /// Represents a database file.
    /// </summary>
    public class DataStorage : AbstractElement
    {
        /// <summary>
        /// Used when the storage is built without a password.
        /// </summary>
        private static readonly string DEFAULT_PASSWORD = "*_*_*";

        private ACUser mLoggedUser;

        /// <summary>
        /// Gets or sets the Access Control logged user.
        /// </summary>
        public ACUser ACLoggedUser
        {
            get
            {
                return mLoggedUser;
            }
            set
            {
                mLoggedUser = value;
                // The user counts as logged only when the storage's user collection contains it;
                // any other user is kept but treated as anonymous.
                IsLogged = ACUsers.Contains(value);
            }
        }        

        /// <summary>
        /// Gets a value determining if the current user is logged in the system or anonymous.
        /// </summary>
        public bool IsLogged { get; set; }
        
        /// <summary>
        /// Logout the current user.
        /// </summary>
        public void Logout()
        {
            // Logging out always resets to the anonymous user, so the logged user is never null
            // after construction.
            mLoggedUser = ACUser.AnonymousUser;
            IsLogged = false;
        }

        public ACUsersCollection ACUsers { get; private set; }
        public ACDefaultLevelsCollection ACDefaultLevels { get; private set; }

        protected void ConstructACCollections()
        {
            ACUsers = new ACUsersCollection();
            ACDefaultLevels = new ACDefaultLevelsCollection();
        }

        public void ResetACData()
        {
            // Calling this before ConstructACCollections would fail on null collections; the
            // constructor builds them first.
            ACUsers.Clear();
            ACDefaultLevels.Clear();
        }

        public bool SecurityEnabled { get; set; }
        public string MinAppVersion { get; set; }

        /// <summary>
        /// Gets or sets the path.
        /// </summary>
        /// <value>
        /// The path to the database file.
        /// </value>
        public string Path { get; set; }

        /// <summary>
        /// Gets or sets the password.
        /// </summary>
        /// <value>
        /// The database file password.
        /// </value>
        public string Password { get; set; }

        /// <summary>
        /// Gets or sets whether the current database is loaded or not.
        /// </summary>
        public bool IsLoaded { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataStorage"/> class.
        /// </summary>
        /// <param name="name">The database name.</param>
        /// <param name="description">The description.</param>
        /// <param name="path">The path.</param>
        /// <param name="password">The password.</param>
        /// <param name="parent">The element's parent.</param>
        public DataStorage(string name, string description, string path, string password, IElement parent)
            : base(name, description, parent)
        {
            // The collections must exist before Logout and before any ACLoggedUser assignment,
            // which reads ACUsers.
            ConstructACCollections();
            Logout();
            Path = path;
            Password = password;
            Elements = new DataStorageElements(this);
        }

        /// <summary>
        /// The parameterless constructor passes an empty password, not the default one.
        /// </summary>
        public DataStorage()
            : this(string.Empty, string.Empty, string.Empty, string.Empty, null)
        {
        }

        public DataStorage(string name, string description, string path, IElement parent)
            : this(name, description, path, DEFAULT_PASSWORD, parent)
        {
        }

        /// <summary>
        /// Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">The visitor.</param>
        public override void Accept(IVisitor visitor)
        {
            if (visitor != null)
            {
                visitor.VisitStorage(this);
            }
        }

        /// <summary>
        /// Clones this object.
        /// </summary>
        /// <returns>A copy of this object.</returns>
        public override object Clone()
        {
            // Access control users, default levels and the logged user are not copied; the clone
            // starts logged out with empty collections.
            DataStorage cloned = new DataStorage(Name, Description, Path, Password, Parent)
            {
                SecurityEnabled = SecurityEnabled,
                MinAppVersion = MinAppVersion,
                IsLoaded = IsLoaded
            };
            return cloned;
        }

        /// <summary>
        /// Gets the level.
        /// </summary>
        /// <value>
        /// The level.
        /// </value>
        public override SystemStructureLevelEnum Level
        {
            get { return SystemStructureLevelEnum.System; }
        }

        /// <summary>
        /// Gets this object as its storage element.
        /// </summary>
        /// <value>
        /// The database/file element.
        /// </value>
        public override IElement Storage
        {
            // The storage is the root of the system structure and is its own storage element.
            get { return this; }
        }
    }
}
