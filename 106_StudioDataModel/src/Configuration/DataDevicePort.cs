using System.Globalization;
using Melrovex.Globalization;

namespace Studio.Data.Model.Configuration
{
    /// <summary>
    /// Represents a device port element.
    /// </summary>
    public class DataDevicePort : AbstractDatabaseElement, IProtocolType, IIsDefault
    {
        private bool mIsDefault;
        private int mProtocolTypeId;
        /// <summary>
        /// Gets the type id.
        /// </summary>
        /// <value>
        /// The type id.
        /// </value>
        public int ProtocolType
        {
            get
            {
                return mProtocolTypeId;
            }
        }
        /// <summary>
        /// Gets or sets a value indicating whether this instance is the default port for its device.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance is default; otherwise, <c>false</c>.
        /// </value>
        public bool IsDefault
        {
            get
            {
                return mIsDefault;
            }
            set
            {
                mIsDefault = value;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataDevicePort"/> class.
        /// </summary>
        /// <param name="id">The identifier.</param>
        /// <param name="protocol">The protocol.</param>
        /// <param name="isDefault">if set to <c>true</c> sets the element as default.</param>
        /// <param name="parent">The element's parent.</param>
        public DataDevicePort(long id, int protocol, bool isDefault, IElement parent)
            : base(id, protocol.ToString(CultureInfo.InvariantCulture), string.Empty, parent)
        {
            mProtocolTypeId = protocol;
            mIsDefault = isDefault;
            Elements = new DataDevicePortElements(this);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataDevicePort"/> class.
        /// </summary>
        /// <param name="parent">The parent.</param>
        public DataDevicePort(IElement parent)
            : this(-1L, -1, false, parent)
        { }
        /// <summary>
        /// Gets the type identifier.
        /// </summary>
        /// <value>
        /// The type identifier.
        /// </value>
        public override string TypeId
        {
            get { return string.Format(CultureInfo.InvariantCulture, "{0},{1}", base.TypeId, ProtocolType); }
        }

        /// <summary>
        /// Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">The visitor.</param>
        public override void Accept(IVisitor visitor)
        {
            if (visitor != null)
            {
                visitor.VisitDevicePort(this);
            }
        }

        /// <summary>
        /// Clones this object.
        /// </summary>
        /// <returns>A copy of this object.</returns>
        public override object Clone()
        {
            // The clone has a fresh empty collection, so the connection folder and its connections
            // are not copied.
            DataDevicePort cloned = new DataDevicePort(DatabaseId, ProtocolType, IsDefault, Parent);
            return cloned;
        }

        /// <summary>
        /// Gets the connections folder.
        /// </summary>
        /// <value>
        /// The connection folder.
        /// </value>
        public DataConnectionFolder ConnectionsFolder
        {
            get
            {
                DataConnectionFolder connFolder = null;
                // Returns the first connection folder among the port's elements, or null if it has
                // none.
                foreach (IElement fld in Elements)
                {
                    connFolder = fld as DataConnectionFolder;
                    if (connFolder != null) { break; }
                }
                return connFolder;
            }
        }

        /// <summary>
        /// Gets the default connection.
        /// </summary>
        /// <value>
        /// The default connection.
        /// </value>
        public DataConnection DefaultConnection
        {
            get
            {
                // Null when the port has no connection folder, or when that folder has no
                // connections.
                if (ConnectionsFolder != null) { return ConnectionsFolder.DefaultConnection; }
                return null;
            }
        }
    }

    /// <summary>
    /// Represents a device port's elements.
    /// </summary>
    public class DataDevicePortElements : AbstractElementCollection
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DataDevicePortElements"/> class.
        /// </summary>
        /// <param name="parent">The parent.</param>
        public DataDevicePortElements(DataDevicePort parent)
            : base(parent)
        {
            CollectionVisitor = new ElementCollectionVisitors.DataDevicePortCollectionVisitor();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataDevicePortElements"/> class.
        /// </summary>
        public DataDevicePortElements()
            : this(null)
        {
        }
    }
}
