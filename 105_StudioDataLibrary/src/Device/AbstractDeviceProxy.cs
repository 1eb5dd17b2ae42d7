/*
 * Wraps a configuration DataDevice for display and editing in a property grid, reading most values
 * straight from the wrapped element through TypedData and writing a few back to it. The Globalized
 * attributes give localized category, name and description keys, while ReadOnly and Browsable
 * decide what the grid lets users see or edit. Support, validation and log-on flags are plain
 * state set from outside, and the display properties turn them into localized "Yes" or "No"
 * strings at each read. Subclasses supply the protocol name and Validate, and may override the
 * virtual display and association members.
 */
using System;
using System.ComponentModel;
using System.Text;
using Studio.Data.Model;
using Studio.Settings;
using Studio.Data.Model.Configuration;
using Melrovex.Globalization;

namespace Studio.Data.Library.Device
{
    /// <summary>
    /// Base class for all device proxy.
    /// </summary>
    public abstract class AbstractDeviceProxy : GenericElementProxy<Studio.Data.Model.Configuration.DataDevice>, IDeviceProxy
    {
        /// <summary>
        /// Validate the device information to the DataModel
        /// </summary>
        public abstract void Validate();

        /// <summary>
        /// Constructeur.
        /// </summary>
        /// <param name="element"></param>
        protected AbstractDeviceProxy(Studio.Data.Model.Configuration.DataDevice element)
            : base(element)
        {
        }

        /// <summary>
        /// The label is looked up on each read, so it follows a language change without rebuilding
        /// the proxy.
        /// </summary>
        public override string TypeName
        {
            get
            {
                return LanguageResources.GetString("Device");
            }
        }

        #region Getter/Setter

        /// <summary>
        /// Abstract, so each device kind names its own protocol; it has no setter, so the grid
        /// cannot change it.
        /// </summary>
        [GlobalizedCategory("DeviceInformation"), GlobalizedDisplayName("ConfigurationProtocol"), GlobalizedDescription("ConfigurationProtocol")]
        public abstract string DeviceProtocol
        {
            get;
        }

        [GlobalizedCategory("DeviceInformation"), GlobalizedDisplayName("DeviceModel"), GlobalizedDescription("DeviceModel"), ReadOnly(true)]
        public virtual string DeviceModel
        {
            get
            {
                return this.TypedData.Model;
            }
        }

        /// <summary>
        /// Hidden from the grid; it mirrors DeviceModel by default so a subclass can present a
        /// different model text while DeviceModel keeps the raw value.
        /// </summary>
        [System.ComponentModel.Category("Debug")]
        [System.ComponentModel.Browsable(false)]
        public virtual string PresentedDeviceModel
        {
            get
            {
                return this.DeviceModel;
            }
        }

        [GlobalizedCategory("DeviceInformation"), GlobalizedDisplayName("DeviceType"), GlobalizedDescription("DeviceType"), ReadOnly(true)]
        public virtual string DeviceType
        {
            get
            {
                return this.TypedData.Type;
            }
        }

        [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("Language"), GlobalizedDescription("Language")]
        public virtual string DeviceLanguage
        {
            get
            {
                return this.TypedData.Language;
            }
        }

        [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("Supported"), GlobalizedDescription("Supported")]
        public virtual string DeviceSupported
        {
            get
            {
                // "Yes" needs both flags true: with IsModelSupported true and IsTypeSupported
                // false the grid shows "No". Both start false, so a new proxy shows "No" until
                // they are set.
                return LanguageResources.GetString((this.IsModelSupported && this.IsTypeSupported) ? "Yes" : "No");
            }
        }

        /// <summary>
        /// Browsable(false) hides this from the grid even though it carries display attributes.
        /// </summary>
        [Browsable(false), GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("Validated"), GlobalizedDescription("Validated")]
        public virtual string DeviceValidated
        {
            get
            {
                return LanguageResources.GetString((this.IsValidated) ? "Yes" : "No");
            }
        }

        [GlobalizedCategory("Templates"), GlobalizedDisplayName("OriginalDataModelFile"), GlobalizedDescription("OriginalDataModelFile")]
        public virtual string DeviceDataModel
        {
            get
            {
                return this.TypedData.DataModel;
            }
        }

        [GlobalizedCategory("Templates"), GlobalizedDisplayName("DataModelFile"), GlobalizedDescription("DataModelFile"), ReadOnly(true)]
        public virtual string DeviceDataModelFullPath
        {
            get
            {
                return this.TypedData.DataModelFullPath;
            }
        }

        [GlobalizedCategory("Templates"), GlobalizedDisplayName("DataModelSupplier"), GlobalizedDescription("DataModelSupplier"), ReadOnly(true), Browsable(false)]
        public virtual string DeviceDataModelSupplier
        {
            get
            {
                return this.TypedData.DataModelSupplier;
            }
        }

        /// <summary>
        /// Not virtual, unlike the other display properties; it turns IsLogOn into a localized
        /// "Yes" or "No".
        /// </summary>
        [GlobalizedCategory("DeviceInformation"), GlobalizedDisplayName("DeviceLoggedIn"), GlobalizedDescription("DeviceLoggedIn")]
        public string IsLogOnDevice
        {
            get { return LanguageResources.GetString((this.IsLogOn) ? "Yes" : "No"); }
        }

        /// <summary>
        /// ReadOnly(true) only stops editing in the grid; this setter and those of the next three
        /// properties still write straight into the wrapped element, so code can change the values.
        /// </summary>
        [GlobalizedCategory("DeviceInformation"), GlobalizedDisplayName("SclFileId"), GlobalizedDescription("SclFileId")]
        [ReadOnly(true)]
        public virtual string DeviceSclFileId
        {
            get { return this.TypedData.SclFileId; }
            set { this.TypedData.SclFileId = value; }
        }

        [GlobalizedCategory("DeviceInformation"), GlobalizedDisplayName("SclIedName"), GlobalizedDescription("SclIedName")]
        [ReadOnly(true)]
        public virtual string DeviceSclIedName
        {
            get { return this.TypedData.SclIedName; }
            set { this.TypedData.SclIedName = value; }
        }

        [GlobalizedCategory("DeviceInformation"), GlobalizedDisplayName("SRReference"), GlobalizedDescription("SRReference")]
        [ReadOnly(true)]
        public virtual string SafeRepositoryReference
        {
            get { return this.TypedData.SafeRepositoryReference; }
            set { this.TypedData.SafeRepositoryReference = value; }
        }

        [GlobalizedCategory("DeviceInformation"), GlobalizedDisplayName("SRSerial"), GlobalizedDescription("SRSerial")]
        [ReadOnly(true)]
        public virtual string SafeRepositorySerial
        {
            get { return this.TypedData.SafeRepositorySerialNumber; }
            set { this.TypedData.SafeRepositorySerialNumber = value; }
        }

        /// <summary>
        /// Set from outside; together with IsTypeSupported it drives DeviceSupported.
        /// </summary>
        [Browsable(false)]
        public bool IsModelSupported { get; set; }

        /// <summary>
        /// Defaults: a device counts as associated and as holding no association data,
        /// ClearAssociationData returns false and Disassociate does nothing unless a subclass
        /// overrides them.
        /// </summary>
        [Browsable(false)]
        public virtual bool IsAssociated { get { return true; } }

        [Browsable(false)]
        public virtual bool ContainsAssociationInformation { get { return false; } }

        public virtual bool ClearAssociationData()
        {
            return false;
        }

        public virtual void Disassociate()
        {
            // Do nothing by default.
        }
        #endregion

        #region Getter/Setter New
        [Browsable(false)]
        public bool IsTypeSupported { get; set; }

        /// <summary>
        /// The flags in this region are hidden from the grid, start false and are set by subclasses
        /// or callers.
        /// </summary>
        [Browsable(false)]
        public bool IsBridgeInitialized { get; set; }

        [Browsable(false)]
        public bool IsValidated { get; set; }

        [Browsable(false)]
        public string DeviceModelId
        {
            get
            {
                return this.TypedData.ModelId;
            }
        }

        /// <summary>
        /// Unlike the model id above, the model issue can be written back to the wrapped element.
        /// </summary>
        [Browsable(false)]
        public string DeviceModelIssue
        {
            get
            {
                return this.TypedData.ModelIssue;
            }
            set
            {
                this.TypedData.ModelIssue = value;
            }
        }

        [Browsable(false)]
        [ReadOnly(true)]
        public bool IsLogOn { get; set; }

        [Browsable(false)]
        public bool IsTemplate
        {
            get { return this.TypedData.IsTemplate; }
        }

        [Browsable(false)]
        public string IdTemplate
        {
            get
            {
                return this.TypedData.IdTemplate;
            }
        }

        #endregion
    }
}
