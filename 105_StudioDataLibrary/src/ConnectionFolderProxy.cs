using System;
using System.Text;
using Studio.Data.Model.Configuration;
using System.ComponentModel;
using Melrovex.Globalization;

namespace Studio.Data.Library
{
    /// <summary>
    /// Concrete implementation of GenericElementProxy<DataConnectionFolder>;defines application specific functionalities on a Connection folder object.
    /// </summary>
    public class ConnectionFolderProxy : GenericElementProxy<DataConnectionFolder>
    {
        /// <summary>
        /// Initializes a new instance of the ConnectionFolderProxy class.
        /// </summary>
        /// <param name="element">Business object on which this class will apply.</param>
        internal ConnectionFolderProxy(DataConnectionFolder element)
            : base(element) { }

        #region Public properties

        /// <summary>
        /// Gets the element type name.
        /// </summary>
        public override string TypeName
        {
            // The folder always shows the same localized label for both its type name and its
            // name.
            get { return LanguageResources.GetString("Connections"); }
        }

        /// <summary>
        /// Indicates whether the element supports copy/paste.
        /// </summary>
        public override bool CanCopy
        {
            // Copy, delete and editing of name or description are all turned off, so the folder
            // stays fixed under its parent.
            get { return false; }
        }

        /// <summary>
        /// Indicates whether the element supports delete.
        /// </summary>
        public override bool CanDelete
        {
            get { return false; }
        }

        /// <summary>
        /// Indicates if the description can be edited.
        /// </summary>
        public override bool CanEditDescription
        {
            get { return false; }
        }

        /// <summary>
        /// Indicates if the name can be edited.
        /// </summary>
        public override bool CanEditName
        {
            get { return false; }
        }
        /// <summary>
        /// The name of the element.
        /// </summary>
        [ReadOnly(true)]
        public override string Name
        {
            // The name is computed from resources and is never stored, so the grid shows it as
            // read-only.
            get { return LanguageResources.GetString("Connections"); }
        }

        /// <summary>
        /// The description.
        /// </summary>
        [Browsable(false)]
        public override string Description
        {
            get { return String.Empty; }
        }
        #endregion Public properties

        #region Properties in property grid

        /// <summary>
        /// Path
        /// </summary>
        [Browsable(false)]
        public override string Path
        {
            get { return base.Path; }
        }

        /// <summary>
        /// Gets the number of elements in the collection.
        /// </summary>
        [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("Count"), GlobalizedDescription("Count")]
        public int ConnectionsCount
        {
            // Counts every element directly held by the folder, not only connections of one kind.
            get { return Data.Elements.Count; }
        }
        #endregion Properties in property grid
    }
}
