using System.Globalization;

namespace Studio.Data.Model.Configuration
{   

    /// <summary>
    /// Represents the different Folders explored in the Studio.
    /// </summary>
    public class DataFileFolder : AbstractDatabaseElement, IProtocolType
    {
        private int mFolderTypeId;
        private string mFilter;
        private string mFolderName;
        private string mFolderTypeName;
        private bool mIsActive;

        /// <summary>
        /// Gets the Folder type id.
        /// </summary>
        /// <value>
        /// The Folder type id.
        /// </value>
        public int FolderTypeId
        {
            get
            {
                return mFolderTypeId;
            }
        }
        /// <summary>
        /// Gets or sets the filter.
        /// </summary>
        /// <value>
        /// The filter.
        /// </value>
        public string Filter
        {
            get
            {
                return mFilter;
            }
            set
            {
                mFilter = value;
            }
        }
        /// <summary>
        /// Gets the protocol type.
        /// </summary>
        /// <value>
        /// The protocol type.
        /// </value>
        public int ProtocolType
        {
            get
            {
                if (Parent != null && Parent is IProtocolType)
                {
                    return ((IProtocolType)Parent).ProtocolType;
                }
                else
                {
                    return 0;
                }
            }
        }

        /// <summary>
        /// Gets or sets the name of the folder.
        /// </summary>
        /// <value>
        /// The name of the folder.
        /// </value>
        public string FolderName
        {
            get
            {
                return mFolderName;
            }
            set
            {
                mFolderName = value;
            }
        }
        /// <summary>
        /// Gets or sets the name of the folder type.
        /// </summary>
        /// <value>
        /// The name of the folder type.
        /// </value>
        public string FolderTypeName
        {
            get
            {
                return mFolderTypeName;
            }
            set
            {
                mFolderTypeName = value;
            }
        }

        /// <summary>
        /// Gets the name.
        /// </summary>
        /// <value>
        /// The name of the folder.
        /// </value>
        [Comparable("Name")]
        public override string Name
        {
            get
            {
                if (!string.IsNullOrEmpty(FolderName))
                    return FolderName;
                return FolderTypeName;
            }
            set
            {
                // Assigning the name writes the folder name only for user data folders; for other
                // folders it changes the type name, which Name returns only while the folder name
                // is empty.
                if (IsUserDataFolder)
                    mFolderName = value;
                else
                    mFolderTypeName = value;
            }
        }

        /// <summary>
        /// Determines whether this instance is active.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance is active; otherwise, <c>false</c>.
        /// </value>
        public bool IsActive
        {
            get
            {
                return mIsActive;
            }
            set
            {
                mIsActive = value;
            }
        }
        /// <summary>
        /// Gets a value which indicates if the element is an active file folder for PG89 files.
        /// </summary>
        public bool IsS30RelatedFolder
        {
            get
            {
                // Folder types 16 to 20 are the S30 related folders.
                if ((FolderTypeId == 17) || //S30 file folder
                    (FolderTypeId == 18) || //S30 file folder
                    (FolderTypeId == 19) || //S30 file folder
                    (FolderTypeId == 16) || //S30 file folder
                    (FolderTypeId == 20))   //S30 file folder
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is user data folder.
        /// </summary>
        public bool IsUserDataFolder
        {
            get { return FolderTypeId == (int)FileFolderEnum.UserDataFolder; }
        }


        /// <summary>
        /// Gets a value indicating whether this instance is unique per location.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance is unique per location; otherwise, <c>false</c>.
        /// </value>
        public override bool IsUniquePerLocation
        {
            // Only user data folders are unique per location.
            get
            {
                return IsUserDataFolder;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataFileFolder"/> class.
        /// </summary>
        /// <param name="id">The identifier.</param>
        /// <param name="type">The type.</param>
        /// <param name="folderName">Name of the folder.</param>
        /// <param name="folderTypeName">Name of the folder type.</param>
        /// <param name="description">The description.</param>
        /// <param name="filter">The filter.</param>
        /// <param name="parent">The parent.</param>
        public DataFileFolder(long id, int type, string folderName, string folderTypeName, string description, string filter, IElement parent)
            : base(id, folderTypeName, description, parent)
        {
            mFilter = filter;
            mFolderTypeId = type;
            // Folders built without an explicit flag start active.
            mIsActive = true;
            mFolderName = folderName;
            Elements = new DataFileFolderElements(this);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataFileFolder"/> class.
        /// </summary>
        /// <param name="id">The identifier.</param>
        /// <param name="type">The type.</param>
        /// <param name="folderName">Name of the folder.</param>
        /// <param name="folderTypeName">Name of the folder type.</param>
        /// <param name="description">The description.</param>
        /// <param name="filter">The filter.</param>
        /// <param name="isActive">Indicates whether the element is an active file folder or not.</param>
        /// <param name="parent">The parent.</param>
        public DataFileFolder(long id, int type, string folderName, string folderTypeName, string description, string filter, bool isActive, IElement parent)
            : base(id, folderTypeName, description, parent)
        {
            mFilter = filter;
            mFolderTypeId = type;
            mIsActive = isActive;
            mFolderName = folderName;
            Elements = new DataFileFolderElements(this);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataFileFolder"/> class.
        /// </summary>
        /// <param name="parent">The parent.</param>
        public DataFileFolder(IElement parent)
            : this(-1L, -1, string.Empty, string.Empty, string.Empty, string.Empty, parent)
        {
        }

        /// <summary>
        /// Gets the type identifier.
        /// </summary>
        /// <value>
        /// The type identifier.
        /// </value>
        [Comparable("TypeId")]
        public override string TypeId
        {
            get 
            {
                string value = string.Format(CultureInfo.InvariantCulture, "{0},{1}", base.TypeId, FolderTypeId);
                // User data folders leave the protocol out of their type id, so they match across
                // protocols; other folders include it.
                if (!IsUserDataFolder)
                    value += string.Format(CultureInfo.InvariantCulture, ",{0}", ProtocolType);
                return value; 
            }
        }

        /// <summary>
        /// Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">The visitor.</param>
        public override void Accept(IVisitor visitor)
        {
            if (visitor != null)
            {
                visitor.VisitFileFolder(this);
            }
        }

        /// <summary>
        /// Clones this object
        /// </summary>
        /// <returns>A copy of the object</returns>
        public override object Clone()
        {
            // Name is passed as the type name, so a folder with a folder name gets that name as
            // its type name in the clone; the contained files are not copied.
            DataFileFolder cloned = new DataFileFolder(DatabaseId, FolderTypeId, FolderName, Name, Description, Filter, IsActive, Parent);
            return cloned;
        }
        
    }

    /// <summary>
    /// Represents a file folder's elements.
    /// </summary>
    public class DataFileFolderElements : AbstractWithDefaultElementCollection
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DataFileFolderElements"/> class.
        /// </summary>
        /// <param name="parent">The parent.</param>
        public DataFileFolderElements(DataFileFolder parent)
            : base(parent)
        {
            CollectionVisitor = new ElementCollectionVisitors.DataFileFolderCollectionVisitor();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataFileFolderElements"/> class.
        /// </summary>
        public DataFileFolderElements()
            : this(null)
        {
        }
    }


}
