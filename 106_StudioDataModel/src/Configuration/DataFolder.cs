using System;
using Melrovex.Globalization;

namespace Studio.Data.Model.Configuration
{
    /// <summary>
    /// Represents the ConnectionFolder's elements.
    /// </summary>
    public class DataConnectionFolderElements : AbstractWithDefaultElementCollection
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DataConnectionFolderElements"/> class.
        /// </summary>
        /// <param name="parent">The folder's parent.</param>
        public DataConnectionFolderElements(DataConnectionFolder parent)
            : base(parent)
        {
            CollectionVisitor = new ElementCollectionVisitors.DataConnectionCollectionVisitor();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataConnectionFolderElements"/> class.
        /// </summary>
        public DataConnectionFolderElements()
            : this(null)
        {
        }

        /// <summary>
        /// Removes the element at the specified index of the Collection.
        /// </summary>
        /// <param name="index">The zero-based index of the element to remove.</param>
        /// <exception cref="T:System.NotSupportedException">
        /// The Collection is read-only.
        /// </exception>
        /// <exception cref="T:System.ArgumentOutOfRangeException">
        /// <para>
        /// <paramref name="index"/> is less than zero.
        /// </para>
        /// <para>
        /// -or-
        /// </para>
        /// <para>
        /// <paramref name="index"/> is equal to or greater than System.Collections.ObjectModel.Collection`1.Count.
        /// </para>
        /// </exception>
        protected override void RemoveItem(int index)
        {
            base.RemoveItem(index);
            // Once the last connection is gone the owning device's default connection port type is
            // reset to None, which disables the online operation checks that depend on the port
            // type.
            if(Count == 0)
            {
                //if the last connection is removed, it is necessary to set a default port connection type
                DataConnectionFolder dataConnectionFolder = Parent as DataConnectionFolder;
                // Without a connection folder parent or an owning device there is nothing to
                // reset, so the removal still succeeds.
                if (dataConnectionFolder == null) { return; }
                DataDevice dataDevice = dataConnectionFolder.GetFirstParentByType<DataDevice>();
                if (dataDevice == null) { return; }
                dataDevice.DefaultConnectionPortType = PortTypeEnum.None;                
            }
        }
    }

    /// <summary>
    /// Represents the ConnectionFolder - inheritance from Folder.
    /// </summary>
    public class DataConnectionFolder : AbstractDatabaseElement, IProtocolType
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DataConnectionFolder"/> class.
        /// </summary>
        /// <param name="parent">The element's parent.</param>
        public DataConnectionFolder(IElement parent)
            : base(-1L, string.Empty, string.Empty, parent)
        {
            // The folder itself has no database id; it reports its parent's id.
            Elements = new DataConnectionFolderElements(this);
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
        /// Gets the database id.
        /// </summary>
        /// <value>
        /// Database id as Int64
        /// </value>
        public override long DatabaseId
        {
            get
            {
                var parentDatabase = Parent as IDatabaseElement;

                // -1 marks a folder with no database element above it.
                if (parentDatabase == null)
                    return -1;

                return parentDatabase.DatabaseId;
            }
        }

        /// <summary>
        /// Gets the element's name.
        /// </summary>
        /// <value>
        /// The name.
        /// </value>
        public override string Name
        {
            // The name is always the localized "Connections" text; the name given to the base
            // class is ignored.
            get { return LanguageResources.GetString("Connections"); }
        }

        /// <summary>
        /// Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">The visitor.</param>
        public override void Accept(IVisitor visitor)
        {
            if (visitor != null)
            {
                visitor.VisitConnectionFolder(this);
            }
        }

        /// <summary>
        /// Clones this object.
        /// </summary>
        /// <returns>A copy of the object.</returns>
        public override object Clone()
        {
            // Only the parent is copied; the connections in the folder are not copied.
            DataConnectionFolder cloned = new DataConnectionFolder(Parent);
            return cloned;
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
                DataConnection defaultConnection = null;
                foreach (DataConnection conn in Elements)
                {
                    if (conn.IsDefault)
                    {
                        defaultConnection = conn;
                        break;
                    }
                }

                // With no default flagged the first element is used, and with no elements the
                // result is null.
                if (defaultConnection == null)
                {
                    if (Elements.Count == 0) { return defaultConnection; }
                    //-- pick the first (only one port)
                    defaultConnection = Elements[0] as DataConnection;
                }

                return defaultConnection;
            }
        }
    }
}
