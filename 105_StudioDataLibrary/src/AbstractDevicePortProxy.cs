using System;
using System.Text;
using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Model.Configuration;
using Studio.Data.Security;

namespace Studio.Data.Library
{
    /// <summary>
    /// Abstract implementation of GenericElementProxy<DataDevicePort>; defines application specific functionalities for a device port.
    /// </summary>
    public abstract class AbstractDevicePortProxy : GenericElementProxy<DataDevicePort>
    {
        /// <summary>
        /// Initializes a new instance of the AbstractDevicePortProxy class.
        /// </summary>
        /// <param name="element">Business object on which this class will apply.</param>
        protected AbstractDevicePortProxy(DataDevicePort element)
            : base(element) { }

        #region Public properties

        /// <summary>
        /// Gets the element type name.
        /// </summary>
        public override string TypeName
        {
            // A port proxy cannot be renamed, copied or have its description edited.
            get { return LanguageResources.GetString("CommunicationInterface"); }
        }

        /// <summary>
        /// Indicates if the name can be edited.
        /// </summary>
        public override bool CanEditName
        {
            get { return false; }
        }

        /// <summary>
        /// Indicates whether the element supports copy/paste.
        /// </summary>
        public override bool CanCopy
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
        /// The description.
        /// </summary>
        [Browsable(false)]
        public override string Description
        {
            get { return String.Empty; }
        }

        [ReadOnly(true)]
        public override string Name
        {
            // The name is always empty and the description is hidden, so a port is identified in
            // the grid only by its properties.
            get { return String.Empty; }
        }


        #endregion Public properties

        #region Properties in property grid

        /// <summary>
        /// Shown under Configuration, while the connection proxy's IsDefault appears under
        /// GeneralInformation.
        /// </summary>
        [GlobalizedCategory("Configuration"), GlobalizedDisplayName("IsDefault"), GlobalizedDescription("IsDefault")]
        public String InterfaceIsDefault
        {
            get { return LanguageResources.GetString(TypedData.IsDefault ? "Yes" : "No"); }
        }
        #endregion Properties in property grid
    }

}
