using Melrovex.Globalization;

namespace Studio.Data.Model.Configuration
{
    /// <summary>
    /// Represents a File in the database
    /// </summary>
    public class DataFile : AbstractDatabaseElement, IProtocolType, IIsDefault
    {
        private DataFileType mDataFileType = DataFileType.None;
        /// <summary>
        /// Protected so subclasses can set the flag without going through the virtual property.
        /// </summary>
        protected bool mIsExternalFile = false;

        /// <summary>
        /// Initializes a new instance of the <see cref="DataFile"/> class.
        /// </summary>
        /// <param name="id">The identifier.</param>
        /// <param name="name">The name.</param>
        /// <param name="description">The description.</param>
        /// <param name="parent">The parent.</param>
        /// <param name="orgName">Original file name</param>
        /// <param name="orgDate">Original date when file was created</param>
        /// <param name="orgTime">Original time when file was created</param>
        public DataFile(long id, string name, string description, IElement parent,
                        string orgName, string orgDate, string orgTime)
            : base(id, name, description, parent)
        {
            // Files are leaves and share the empty collection.
            Elements = EmptyCollection.Instance;
            // The file type is fixed from the name at construction; a later rename does not update
            // it.
            mDataFileType = DataFileUtilities.ObtainDataFileTypeFromName(name);

            OriginalDate = orgDate;
            OriginalName = orgName;
            OriginalTime = orgTime;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataFile"/> class.
        /// </summary>
        /// <param name="id">The identifier.</param>
        /// <param name="name">The name.</param>
        /// <param name="description">The description.</param>
        /// <param name="parent">The parent.</param>
        public DataFile(long id, string name, string description, IElement parent)
            : base(id, name, description, parent)
        {
            Elements = EmptyCollection.Instance;
            mDataFileType = DataFileUtilities.ObtainDataFileTypeFromName(name);

            OriginalDate = string.Empty;
            OriginalName = string.Empty;
            OriginalTime = string.Empty;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataFile"/> class.
        /// </summary>
        /// <param name="id">The identifier.</param>
        public DataFile(long id)
            : this(id, string.Empty, string.Empty, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataFile"/> class.
        /// </summary>
        /// <param name="id">The identifier.</param>
        /// <param name="parent">The parent.</param>
        public DataFile(long id, IElement parent)
            : this(id, string.Empty, string.Empty, parent)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataFile"/> class.
        /// </summary>
        /// <param name="id">The identifier.</param>
        /// <param name="name">The name.</param>
        /// <param name="parent">The parent.</param>
        public DataFile(long id, string name, IElement parent)
            : this(id, name, string.Empty, parent)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataFile"/> class.
        /// </summary>
        public DataFile()
            : this(-1L, string.Empty, string.Empty, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataFile"/> class.
        /// </summary>
        /// <param name="parent">The parent.</param>
        public DataFile(IElement parent)
            : this(-1L, string.Empty, string.Empty, parent)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataFile"/> class.
        /// </summary>
        /// <param name="name">The name.</param>
        /// <param name="parent">The parent.</param>
        public DataFile(string name, IElement parent)
            : this(-1L, name, string.Empty, parent)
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
                visitor.VisitFile(this);
            }
        }

        /// <summary>
        /// Gets or sets whether the file is an external file or not.
        /// </summary>
        /// <value>
        /// The file external flag value.
        /// </value>
        public virtual bool IsExternalFile
        {
            get { return mIsExternalFile; }
            set { mIsExternalFile = value; }
        }

        /// <summary>
        /// Clones this object
        /// </summary>
        /// <returns>A copy of the object</returns>
        public override object Clone()
        {
            // The clone does not copy the original name, date, time or the default flag; they
            // become empty strings and false.
            DataFile cloned = new DataFile(DatabaseId, Name, Description, Parent)
            {
                IsExternalFile = IsExternalFile
            };
            return cloned;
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
                // A parent that is not a protocol element, or no parent at all, reports protocol
                // 0.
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
        /// Gets the type identifier.
        /// </summary>
        /// <value>
        /// The type identifier.
        /// </value>
        public override string TypeId
        {
            get
            {
                // Files inside a file folder include the folder type and protocol in their type
                // id, so identically named files in different folders or protocols stay distinct.
                if (Parent != null && Parent is DataFileFolder)
                {
                    DataFileFolder dataFileFolderParent = Parent as DataFileFolder;
                    // Uses the current culture, unlike the other type ids, which use the invariant
                    // culture.
                    return string.Format("{0},{1},{2}", base.TypeId, dataFileFolderParent.FolderTypeId, dataFileFolderParent.ProtocolType);
                }
                return base.TypeId;
            }
        }


        /// <summary>
        /// Gets the type of the data file.
        /// </summary>
        public DataFileType DataFileType => mDataFileType;

        /// <summary>
        /// Gets or sets the original name
        /// </summary>
        public string OriginalName
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the original date when file was created
        /// </summary>
        public string OriginalDate
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the original time when file was created
        /// </summary>
        public string OriginalTime
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets if file is the default file for the location
        /// </summary>
        public bool IsDefault
        {
            get;
            set;
        }
    }
}
