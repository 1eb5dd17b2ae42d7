using Melrovex.Globalization;
using Studio.Settings;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Text.RegularExpressions;

namespace Studio.Data.Model.Configuration
{
    /// <summary>
    /// Represents a device in the database.
    /// </summary>
    public class DataDevice : AbstractDatabaseElement, IProtocolType, IDeviceType
    {
        #region Constants
        /// <summary>
        /// Devices whose model parses to at least this number count as extended platform devices,
        /// but only under IEC-103.
        /// </summary>
        private const int mExtPlatformSupportedMinSoftwareVersion = 650;

        /// <summary>
        /// Minimum numeric model for CID file support on IEC-103 devices.
        /// </summary>
        private const int mCidSupportedMinSoftwareVersion = 660;

        /// <summary>
        /// Minimum numeric model for an IEC-103 device to count as CALVITEC; it matches the CID
        /// threshold but is checked separately.
        /// </summary>
        private const int mCyberSecuritySupportedMinSoftwareVersion = 660;

        /// <summary>
        /// Minimum numeric model for an IEC-103 device to count as an CALVITEC HMI device.
        /// </summary>
        private const int mCalvitecHMIMinSoftwareVersion = 670;
        #endregion Constants

        private bool mIsAssociated;
        /// <summary>
        /// Seconds to wait before reconnecting an IEC-103 device after a front serial session; 120
        /// until a nonzero setting timeout replaces it.
        /// </summary>
        private int RequiredAmountOfTimeToReconnectIec103Devices = 120;
        private string mType = string.Empty;
        private string mModel = string.Empty;
        private PortTypeEnum mLastConnectedPortType;
        private string mModelId = string.Empty;
        private string mModelIssue = string.Empty;
        private string mExtendedModel = string.Empty;
        private string mFullSoftwareVersion = string.Empty;
        private string mLanguage = string.Empty;
        private string mDataModel = string.Empty;
        private string mSerial = string.Empty;
        private string mSafeRepositorySerial = string.Empty;
        private string mSafeRepositoryReference = string.Empty;
        private string mDeviceDescription = string.Empty;
        private string mDevicePlantReference = string.Empty;
        private string mDeviceMinorSoftwareVersion = string.Empty;
        private string mSclFileId = string.Empty;
        private string mSclIedName = string.Empty;
        private string mDataModelFullPath = string.Empty;
        private string mDataModelSupplier = string.Empty;
        private string mExpectedDatamodelName;
        private PortTypeEnum mDefaultConnectionPortType;
        private int mIEC61850EditionMode = 0;
        private bool mIsS30Device = false;
        /// <summary>
        /// -1 means no protocol is set yet, so none of the IEC-103 or IEC-61850 rules for the model
        /// id apply.
        /// </summary>
        private int mProtocolType = -1;
        private readonly List<int> mSupportedProtocols = new List<int>();
        private bool mIsTemplate = false;
        private string mIdTemplate;
        /// <summary>
        /// Numeric form of the model, parsed once in the constructor; it stays 0 when the model is
        /// not numeric and does not follow later changes to Model.
        /// </summary>
        private int version;
        /// <summary>
        /// MinValue makes the elapsed time huge, so no reconnection delay is owed before a first
        /// connection is recorded.
        /// </summary>
        private DateTime mLastConnectionTime = DateTime.MinValue;

        /// <summary>
        /// Gets or sets the type.
        /// </summary>
        /// <value>
        /// The type of a device.
        /// </value>
        public string Type
        {
            get { return mType; }
            // Setting the type rebuilds the model id under IEC-103 (type followed by model) and
            // under IEC-61850 (the model alone), so the id stays derived from these fields.
            set
            {
                mType = value;
                if (mProtocolType == IEC103Protocol.IEC103) //IEC-103
                {
                    mModelId = string.Format(CultureInfo.InvariantCulture, "{0}{1}", mType, mModel);
                }
                else if (mProtocolType == Iec61850Protocol.IEC61850) //IEC-61850
                {
                    mModelId = mModel;
                }
            }
        }

        /// <summary>
        /// Gets or sets the model.
        /// </summary>
        /// <value>
        /// The model of a device.
        /// </value>
        public string Model
        {
            get { return mModel; }
            set
            {
                // With no id yet, or an id still equal to the old model, the id follows the new
                // model; the protocol rules below can then overwrite it.
                if (string.IsNullOrEmpty(mModelId) || (mModel == mModelId))

                {
                    mModelId = value;
                }
                mModel = value;

                if (mProtocolType == IEC103Protocol.IEC103) //IEC-103
                {
                    mModelId = string.Format(CultureInfo.InvariantCulture, "{0}{1}", mType, mModel);
                }
                else if (mProtocolType == Iec61850Protocol.IEC61850) //IEC-61850
                {
                    mModelId = mModel;
                }
            }
        }

        /// <summary>
        /// Gets the model.
        /// </summary>
        /// <value>
        /// The model of a device.
        /// </value>
        [Comparable("PresentedModel")]
        public string PresentedModel
        {
            // For IEC-103 the model shown to the user is built from type and model; for all other
            // protocols it is the raw model.
            get
            {
                string presentedModel = Model;
                if (mProtocolType == IEC103Protocol.IEC103)
                {
                    presentedModel = DeviceUtilities.ConstructIEC103DeviceModel(Type, Model);
                }
                return presentedModel;
            }
        }

        /// <summary>
        /// Gets or sets the extended model.
        /// </summary>
        /// <value>
        /// The extended model of a device.
        /// </value>
        public string ExtendedModel
        {
            get
            {
                string extendedModel = string.Empty;
                // Protocol 2 is kept next to IEC-103 here; for any other protocol the stored value
                // is hidden and an empty string is returned.
                if ((mProtocolType == IEC103Protocol.IEC103) || (mProtocolType == 2))
                {
                    extendedModel = mExtendedModel;
                }
                return extendedModel;
            }
            set
            {
                mExtendedModel = value;
            }
        }

        /// <summary>
        /// Gets or sets the full software version.
        /// </summary>
        /// <value>
        /// The full software version.
        /// </value>
        public string FullSoftwareVersion
        {
            // Only IEC-103 devices expose the stored full software version; for others the value
            // is kept but reads as empty.
            get
            {
                string softVersion = string.Empty;
                if (mProtocolType == IEC103Protocol.IEC103)
                {
                    softVersion = mFullSoftwareVersion;
                }
                return softVersion;
            }
            set
            {
                mFullSoftwareVersion = value;
            }
        }

        /// <summary>
        /// Gets or sets the language.
        /// </summary>
        /// <value>
        /// The language.
        /// </value>
        public string Language
        {
            get
            {
                // A null language from the constructor or setter reads as an empty string.
                if (mLanguage == null)
                    return string.Empty;
                return mLanguage;
            }
            set { mLanguage = value; }
        }

        /// <summary>
        /// Gets or sets the type of the protocol.
        /// </summary>
        /// <value>
        /// The type of the protocol.
        /// </value>
        public int ProtocolType
        {
            get { return mProtocolType; }
            // Changing the protocol re-derives the model id at once, so the type, model and
            // protocol can be set in any order.
            set
            {
                mProtocolType = value;
                if (mProtocolType == IEC103Protocol.IEC103) //IEC-103
                {
                    mModelId = string.Format(CultureInfo.InvariantCulture, "{0}{1}", mType, mModel);
                }
                else if (mProtocolType == Iec61850Protocol.IEC61850) //IEC-61850
                {
                    mModelId = mModel;
                }
            }
        }

        /// <summary>
        /// Gets or sets the serial.
        /// </summary>
        /// <value>
        /// The serial of a device.
        /// </value>
        [Comparable("Serial")]
        public string Serial
        {
            get { return mSerial; }
            set
            {
                mSerial = value;
            }
        }

        /// <summary>
        /// Gets or sets the Safe Repository serial number.
        /// </summary>
        /// <value>
        /// The Safe Repository serial number.
        /// </value>
        [Comparable("SafeRepositorySerialNumber")]
        public string SafeRepositorySerialNumber
        {
            get { return mSafeRepositorySerial; }
            set
            {
                mSafeRepositorySerial = value;
            }
        }

        /// <summary>
        /// Gets or sets the Safe Repository reference.
        /// </summary>
        /// <value>
        /// The Safe Repository reference.
        /// </value>
        [Comparable("SafeRepositoryReference")]
        public string SafeRepositoryReference
        {
            get { return mSafeRepositoryReference; }
            set
            {
                mSafeRepositoryReference = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is associated.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is associated; otherwise, <c>false</c>.
        /// </value>
        public bool IsAssociated
        {
            get { return mIsAssociated; }
            set
            {
                mIsAssociated = value;
            }
        }

        /// <summary>
        /// Gets a value indicating whether [ignore serial].
        /// </summary>
        /// <value>
        /// <c>true</c> if [ignore serial]; otherwise, <c>false</c>.
        /// </value>
        public bool IgnoreSerial
        {
            // The serial is ignored for IEC-103 devices that report the literal "Not available",
            // and always for protocol 2.
            get
            {
                bool ignoreSerial = false;

                string NotAvailableString = "Not available";

                if ((mProtocolType == IEC103Protocol.IEC103) && (!string.IsNullOrEmpty(Serial)))
                {
                    if (Serial.Equals(NotAvailableString))
                    {
                        ignoreSerial = true;
                    }
                }
                else if (mProtocolType == 2)
                {
                    ignoreSerial = true;
                }
                return ignoreSerial;
            }
        }

        /// <summary>
        /// Gets or sets the device description.
        /// </summary>
        /// <value>
        /// The device description.
        /// </value>
        public string DeviceDescription
        {
            get { return mDeviceDescription; }
            set
            {
                mDeviceDescription = value;
            }
        }

        /// <summary>
        /// Gets or sets the device plant reference.
        /// </summary>
        /// <value>
        /// The device plant reference.
        /// </value>
        public string DevicePlantReference
        {
            get { return mDevicePlantReference; }
            set
            {
                mDevicePlantReference = value;
            }
        }

        /// <summary>
        /// Gets or sets the device minor software version.
        /// </summary>
        /// <value>
        /// The device minor software version.
        /// </value>
        [Comparable("DeviceMinorSoftwareVersion")]
        public string DeviceMinorSoftwareVersion
        {
            get { return mDeviceMinorSoftwareVersion; }
            set
            {
                mDeviceMinorSoftwareVersion = value;
            }
        }

        /// <summary>
        /// Gets or sets the scl file id.
        /// </summary>
        /// <value>
        /// The scl file id.
        /// </value>
        public string SclFileId
        {
            get { return mSclFileId; }
            set
            {
                mSclFileId = value;
            }
        }

        /// <summary>
        /// Gets or sets the a name of the IED.
        /// </summary>
        /// <value>
        /// The IED name.
        /// </value>
        public string SclIedName
        {
            get { return mSclIedName; }
            set
            {
                mSclIedName = value;
            }
        }

        /// <summary>
        /// Gets or sets the data model.
        /// </summary>
        /// <value>
        /// The data model.
        /// </value>
        public string DataModel
        {
            get { return mDataModel; }
            set
            {
                mDataModel = value;
            }
        }

        /// <summary>
        /// Gets or sets the data model full path.
        /// </summary>
        /// <value>
        /// The data model full path.
        /// </value>
        public string DataModelFullPath
        {
            get { return mDataModelFullPath; }
            set
            {
                mDataModelFullPath = value;
            }
        }

        /// <summary>
        /// Gets or sets the data model supplier.
        /// </summary>
        /// <value>
        /// The data model supplier.
        /// </value>
        public string DataModelSupplier
        {
            get { return mDataModelSupplier; }
            set
            {
                mDataModelSupplier = value;
            }
        }

        /// <summary>
        /// Gets a value indicating whether this <see cref="DataDevice"/> is imported from SCL file.
        /// </summary>
        /// <value>
        ///   <c>true</c> if imported from SCL file; otherwise, <c>false</c>.
        /// </value>
        public bool ImportedFromScl
        {
            get
            {
                // Both the SCL file id and the IED name must be non-empty; either one alone does
                // not count as an import.
                return (!string.IsNullOrEmpty(SclFileId) && !string.IsNullOrEmpty(SclIedName));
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
            // The protocol is appended to the base type id, so devices of different protocols
            // never share a type id.
            get { return string.Format(CultureInfo.InvariantCulture, "{0},{1}", base.TypeId, ProtocolType); }
        }

        /// <summary>
        /// Gets or sets the model id.
        /// </summary>
        /// <value>
        /// The model id.
        /// </value>
        public string ModelId
        {
            get { return mModelId; }
            // The value assigned here is kept only for protocols other than IEC-103 and IEC-61850;
            // for those two it is replaced by the derived id at once.
            set
            {
                mModelId = value;
                if (mProtocolType == IEC103Protocol.IEC103) //IEC-103
                {
                    mModelId = string.Format(CultureInfo.InvariantCulture, "{0}{1}", mType, mModel);
                }
                else if (mProtocolType == Iec61850Protocol.IEC61850) //IEC-61850
                {
                    mModelId = mModel;
                }
            }
        }

        /// <summary>
        /// Gets the model ID Int32 value.
        /// </summary>
        /// <value>
        /// The model ID Int32 value.
        /// </value>
        public int ModelIdAsInt32
        {
            // Returns -1 when the model id is empty, not numeric or out of the Int32 range; null
            // converts to 0 rather than -1.
            get
            {
                int modelID = -1;

                try
                {
                    modelID = Convert.ToInt32(ModelId);
                }
                catch
                { }

                return modelID;
            }
        }

        /// <summary>
        /// Gets or sets the model issue.
        /// </summary>
        /// <value>
        /// The model issue.
        /// </value>
        public string ModelIssue
        {
            get { return mModelIssue; }
            set
            {
                mModelIssue = value;
            }
        }

        /// <summary>
        /// Gets a read-only list containing integer values representing supported device protocols.
        /// </summary>
        /// <value>
        /// The read-only list.
        /// </value>
        public ReadOnlyCollection<int> SupportedProtocols
        {
            get
            {
                return mSupportedProtocols.AsReadOnly();
            }
        }

        /// <summary>
        /// Adds a protocol represented by the given integer to the internal list.
        /// </summary>
        /// <param name="protocol">The protocol.</param>
        public void AddSupportedProtocol(int protocol)
        {
            // Duplicates are not checked, so the same protocol can appear more than once.
            mSupportedProtocols.Add(protocol);
        }

        /// <summary>
        /// Removes a protocol represented by the given integer from the internal list.
        /// </summary>
        /// <param name="protocol">The protocol.</param>
        public void RemoveSupportedProtocol(int protocol)
        {
            // Only the first occurrence is removed when the protocol is listed more than once.
            mSupportedProtocols.Remove(protocol);
        }

        /// <summary>
        /// Adds a list of supported protocols to the internal list.
        /// </summary>
        /// <param name="protocols">List of protocols.</param>
        public void AddProtocolsRange(IEnumerable<int> protocols)
        {
            mSupportedProtocols.AddRange(protocols);
        }

        /// <summary>
        /// Gets or sets the expected datamodel name.
        /// </summary>
        public string ExpectedDatamodelName
        {
            get
            {
                return mExpectedDatamodelName;
            }
            set
            {
                mExpectedDatamodelName = value;
            }
        }

        /// <summary>
        /// Gets or sets whether is device is template
        /// </summary>
        public bool IsTemplate
        {
            get { return mIsTemplate; }
            set { mIsTemplate = value; }
        }

        /// <summary>
        /// Gets or sets the id of template
        /// </summary>
        public string IdTemplate
        {
            get { return mIdTemplate; }
            set { mIdTemplate = value; }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataDevice"/> class.
        /// </summary>
        /// <param name="id">The database indentity reference.</param>
        /// <param name="protocolType">Type of the protocol.</param>
        /// <param name="name">The device name.</param>
        /// <param name="description">The device description.</param>
        /// <param name="type">The device type.</param>
        /// <param name="model">The device model.</param>
        /// <param name="modelId">The device model id.</param>
        /// <param name="modelIssue">The model issue.</param>
        /// <param name="expectedDataModel">The expected data model.</param>
        /// <param name="iec61850EditionMode">Dual edition byte</param>
        /// <param name="language">The device language.</param>
        /// <param name="dataModel">The device data model.</param>
        /// <param name="serial">The device serial number.</param>
        /// <param name="devDescription">The device description.</param>
        /// <param name="devPlantReference">The device's plant reference.</param>
        /// <param name="devMinorSoftwareVersion">The device's minor software version.</param>
        /// <param name="isS30Device">Indicates if device is a S30 device</param>
        /// <param name="sclFileId">The SCL file id.</param>
        /// <param name="sclIedName">Name of the SCL IED.</param>
        /// <param name="srSerial">The Safe Repository serial number.</param>
        /// <param name="srReference">The Safe Repository reference.</param>
        /// <param name="extendedModel">The extended model.</param>
        /// <param name="fullSoftwareVersion">The full software version.</param>
        /// <param name="parent">The element's parent.</param>
        public DataDevice(long id, int protocolType, string name, string description, string type, string model, string modelId,
                          string modelIssue, string language, string dataModel, string serial, string devDescription, string devPlantReference,
                          string devMinorSoftwareVersion, string sclFileId, string sclIedName, string expectedDataModel, int iec61850EditionMode, bool isS30Device, string srSerial, string srReference,
                          string extendedModel, string fullSoftwareVersion, IElement parent)
            : this(id, protocolType, name, description, type, model, modelId, modelIssue, language, dataModel, serial, devDescription, devPlantReference, devMinorSoftwareVersion, sclFileId, sclIedName, parent)
        {
            // The full constructor sets these fields directly after the shared constructor has
            // run, so none of the property setter logic runs for them.
            mExpectedDatamodelName = expectedDataModel;
            mIEC61850EditionMode = iec61850EditionMode;
            mIsS30Device = isS30Device;
            mSafeRepositorySerial = srSerial;
            mSafeRepositoryReference = srReference;
            mExtendedModel = extendedModel;
            mFullSoftwareVersion = fullSoftwareVersion;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataDevice"/> class.
        /// </summary>
        /// <param name="id">The database indentity reference.</param>
        /// <param name="protocolType">Type of the protocol.</param>
        /// <param name="name">The device name.</param>
        /// <param name="description">The device description.</param>
        /// <param name="type">The device type.</param>
        /// <param name="model">The device model.</param>
        /// <param name="modelId">The device model id.</param>
        /// <param name="modelIssue">The model issue.</param>
        /// <param name="language">The device language.</param>
        /// <param name="dataModel">The device data model.</param>
        /// <param name="serial">The device serial number.</param>
        /// <param name="devDescription">The device description.</param>
        /// <param name="devPlantReference">The device's plant reference.</param>
        /// <param name="devMinorSoftwareVersion">The device's minor software version.</param>
        /// <param name="sclFileId">The SCL file id.</param>
        /// <param name="sclIedName">Name of the SCL IED.</param>
        /// <param name="parent">The element's parent.</param>
        private DataDevice(long id, int protocolType, string name, string description, string type, string model, string modelId,
                          string modelIssue, string language, string dataModel, string serial, string devDescription, string devPlantReference,
                          string devMinorSoftwareVersion, string sclFileId, string sclIedName, IElement parent)
            : base(id, name, description, parent)
        {
            mType = type;
            mModel = model;
            mModelId = modelId;
            mModelIssue = modelIssue;
            mLanguage = language;
            mDataModel = dataModel;
            mSerial = serial;
            mIsAssociated = false;
            mDeviceDescription = devDescription;
            mDevicePlantReference = devPlantReference;
            mDeviceMinorSoftwareVersion = devMinorSoftwareVersion;
            mSclFileId = sclFileId;
            mSclIedName = sclIedName;

            // The device's own protocol is always the first entry in the supported list.
            mProtocolType = protocolType;
            mSupportedProtocols.Add(mProtocolType);

            // A non-numeric model leaves the version at 0, which fails every minimum version
            // check.
            int.TryParse(mModel, out version);

            // Elements are created before the model id is derived; the collection constructor
            // receives this partly built device.
            Elements = new DataDeviceElements(this);

            // A model id passed in for IEC-103 or IEC-61850 is replaced here, so only other
            // protocols keep the given id.
            if (mProtocolType == IEC103Protocol.IEC103) //IEC-103
            {
                mModelId = string.Format(CultureInfo.InvariantCulture, "{0}{1}", mType, mModel);
            }
            else if (mProtocolType == Iec61850Protocol.IEC61850) //IEC-61850
            {
                mModelId = mModel;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataDevice"/> class.
        /// </summary>
        /// <param name="id">The database indentity reference.</param>
        /// <param name="protocolType">Type of the protocol.</param>
        /// <param name="name">The device name.</param>
        /// <param name="description">The device description.</param>
        /// <param name="type">The device type.</param>
        /// <param name="model">The device model.</param>
        /// <param name="modelId">The device model id.</param>
        /// <param name="modelIssue">The model issue.</param>
        /// <param name="language">The device language.</param>
        /// <param name="dataModel">The device data model.</param>
        /// <param name="serial">The device serial number.</param>
        /// <param name="devDescription">The device description.</param>
        /// <param name="devPlantReference">The device's plant reference.</param>
        /// <param name="devMinorSoftwareVersion">The device's minor software version.</param>
        /// <param name="parent">The element's parent.</param>
        public DataDevice(long id, int protocolType, string name, string description, string type, string model, string modelId,
                          string modelIssue, string language, string dataModel, string serial, string devDescription, string devPlantReference,
                          string devMinorSoftwareVersion, IElement parent)
            :
            this(id, protocolType, name, description, type, model, modelId, modelIssue, language, dataModel, serial, devDescription, devPlantReference, devMinorSoftwareVersion, string.Empty, string.Empty, parent)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataDevice"/> class.
        /// </summary>
        /// <param name="parent">The parent.</param>
        public DataDevice(IElement parent)
            : this(-1L, -1, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, parent)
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
                visitor.VisitDevice(this);
            }
        }

        /// <summary>
        /// Gets the type of the device.
        /// </summary>
        /// <value>
        /// The type of the device.
        /// </value>
        public int DeviceType
        {
            get
            {
                // The type is trimmed because padded type strings would otherwise fail to match a
                // device type.
                return (int)DeviceUtilities.ObtainDeviceType(mType.Trim(), mProtocolType);
            }
        }

        /// <summary>
        /// DeviceType values of Modbus devices (104 ModbusDeviceInfo): a generic device is one
        /// whose type is not recognised, an Ana3 one from another maker.
        /// </summary>
        public static class DeviceTypeInt
        {
            public const int Generic = (int)DeviceTypeEnum.None;
            public const int Ana3 = (int)DeviceTypeEnum.NonMelrovex;
        }

        /// <summary>
        /// Clones this object.
        /// </summary>
        /// <returns>
        /// A copy of this object.
        /// </returns>
        public override object Clone()
        {
            // The clone goes through the full constructor, which already adds the protocol once,
            // so copying SupportedProtocols lists the main protocol twice.
            DataDevice cloned = new DataDevice(DatabaseId, ProtocolType, Name, Description, Type,
                                               Model, ModelId, ModelIssue, Language, DataModel, Serial, mDeviceDescription, mDevicePlantReference,
                                               mDeviceMinorSoftwareVersion, SclFileId, SclIedName, mExpectedDatamodelName, mIEC61850EditionMode, mIsS30Device, mSafeRepositorySerial, mSafeRepositoryReference,
                                               mExtendedModel, mFullSoftwareVersion, Parent);
            // Elements, association state, the default connection port type and the last
            // connection data are not copied.
            cloned.AddProtocolsRange(this.SupportedProtocols);
            cloned.IsTemplate = this.IsTemplate;
            cloned.IdTemplate = this.IdTemplate;
            return cloned;
        }

        /// <summary>
        /// Gets the default port if any. Otherwise if there is only one port return it. If there are not ports returns null.
        /// </summary>
        /// <value>
        /// The default port.
        /// </value>
        public DataDevicePort DefaultPort
        {
            get
            {
                // The first port flagged as default wins; when none is flagged the first element
                // is returned, and with no elements null is returned.
                foreach (DataDevicePort port in Elements) //-- search for the default port
                {
                    if (port.IsDefault)
                    {
                        return port;
                    }
                }
                if (Elements.Count > 0) //if there not a default port, return the first (only one port)
                {
                    // If the first element is not a DataDevicePort, null is returned even though
                    // elements exist.
                    return Elements[0] as DataDevicePort;
                }

                return null; //There are not ports
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is extended platform device.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is extended platform device; otherwise, <c>false</c>.
        /// </value>
        public bool ExtendedPlatform
        {
            get
            {
                if (((mProtocolType == IEC103Protocol.IEC103)) && (version >= mExtPlatformSupportedMinSoftwareVersion))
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
        /// Gets a value indicating whether this instance is an IEC-103 device supporting CID files.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance supports CID files; otherwise, <c>false</c>.
        /// </value>
        public bool IsIEC103CSSupported
        {
            get
            {
                if (((mProtocolType == IEC103Protocol.IEC103)) && (version >= mCidSupportedMinSoftwareVersion))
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
        /// Gets a value indicating wheter this instance is CALVITEC device
        /// </summary>
        public bool IsCalvitecDevice
        {
            get
            {
                bool isCalvitecDevice = false;

                switch (mProtocolType)
                {
                    case Iec61850Protocol.IEC61850:
                        // Under IEC-61850 any edition mode above 0 counts as CALVITEC; the software
                        // version is not checked.
                        isCalvitecDevice = (mIEC61850EditionMode > 0);
                        break;
                    case IEC103Protocol.IEC103:
                        isCalvitecDevice = (version >= mCyberSecuritySupportedMinSoftwareVersion);
                        break;
                    default:
                        isCalvitecDevice = false;
                        break;
                }

                return isCalvitecDevice;
            }
        }

        /// <summary>
        /// Gets a value indicating wheter this instance is CALVITEC HMI  device
        /// </summary>
        public bool IsCalvitecHMIDevice
        {
            get
            {
                return ((mProtocolType == IEC103Protocol.IEC103) && (version >= mCalvitecHMIMinSoftwareVersion));
            }
        }

        /// <summary>
        /// Gets or sets the dual mode byte
        /// </summary>
        public int IEC61850EditionMode
        {
            get
            {
                return mIEC61850EditionMode;
            }
            set
            {
                mIEC61850EditionMode = value;
            }
        }

        /// <summary>
        /// Gets if folder is enabled
        /// </summary>
        /// <param name="fileFolderType">folder to test</param>
        /// <returns></returns>
        public bool CheckIfFileFolderIsEnabled(FileFolderEnum fileFolderType)
        {
            // Protocols other than IEC-61850, IEC-103 and EPro, and folder types not listed,
            // always report the folder as disabled.
            bool retVal = false;
            switch (mProtocolType)
            {
                case Iec61850Protocol.IEC61850:
                    switch (fileFolderType)
                    {
                        case FileFolderEnum.BinaryCid:
                        case FileFolderEnum.IEC61850Ed2:
                            // Templates enable every listed folder type whatever the edition mode.
                            retVal = (mIEC61850EditionMode == (int)FileTransferMode.CIDEdition2FileTransfer || mIsTemplate);
                            break;

                        case FileFolderEnum.IEC61850:
                        case FileFolderEnum.BinaryMcl:
                            // Under IEC-61850 both the no file transfer and specific file transfer
                            // modes enable these folders, while IEC-103 accepts only the specific
                            // mode.
                            retVal = (mIEC61850EditionMode == (int)FileTransferMode.NoFileTransfer || mIEC61850EditionMode == (int)FileTransferMode.SpecificFileTransfer || mIsTemplate);
                            break;
                    }
                    break;

                case IEC103Protocol.IEC103:
                    switch (fileFolderType)
                    {
                        case FileFolderEnum.BinaryCid:
                        case FileFolderEnum.IEC61850Ed2:
                            retVal = (mIEC61850EditionMode == (int)FileTransferMode.CIDEdition2FileTransfer || mIsTemplate);
                            break;

                        case FileFolderEnum.IEC61850:
                        case FileFolderEnum.BinaryMcl:
                            retVal = (mIEC61850EditionMode == (int)FileTransferMode.SpecificFileTransfer || mIsTemplate);
                            break;
                    }
                    break;

                case EProProtocol.EPro:
                    retVal = true;
                    break;
            }

            return retVal;
        }

        [Obsolete]
        public int CalvitecPx40Edition
        {
            get
            {
                return mIEC61850EditionMode;
            }
            set
            {
                mIEC61850EditionMode = value;
            }
        }

        /// <summary>
        /// Gets or sets a value for PG89 flag
        /// </summary>
        public bool IsS30Device
        {
            get
            {
                return mIsS30Device;
            }
            set
            {
                mIsS30Device = value;
            }
        }

        /// <summary>
        /// Gets if device is a Pro device or not
        /// </summary>
        public bool IsEProDevice
        {
            get
            {
                return mProtocolType == EProProtocol.EPro;
            }
        }

        /// <summary>
        /// Gets a value indicating whether [device is a S30 device].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [device is a S30 device]; otherwise, <c>false</c>
        /// </value>
        public bool IsPg89Device
        {
            get
            {
                bool pg89Device = false;
                
                try
                {
                    // Matches when the second character of the type is not x or X and the fifth
                    // character is 1; a type shorter than five characters never matches, and a
                    // null type makes the result false.
                    pg89Device = Regex.IsMatch(mType, @"^.[^xX]...1.*");
                }
                catch
                { }

                return pg89Device;
            }
        }

        /// <summary>
        /// Gets whether if device allow online and standard offline operations.
        /// </summary>
        public bool AllowIEC61850OnlineOperations
        {
            get
            {
                // Online operations for IEC-61850 need an edition below CID Ed2 on any port except
                // serial via modem; IEC-103 and protocol 5 need the specific file transfer mode on
                // a plain serial or Ethernet default port that is not an extended platform port.
                if (((ProtocolType == Iec61850Protocol.IEC61850) && (IEC61850EditionMode < (int)FileTransferMode.CIDEdition2FileTransfer) && (DefaultConnectionPortType != PortTypeEnum.SerialViaModem)) ||
                    ((ProtocolType == IEC103Protocol.IEC103 || ProtocolType == 5) && (IEC61850EditionMode == (int)FileTransferMode.SpecificFileTransfer)
                    && (!AllowFileTransferModeOperations) && ((DefaultConnectionPortType == PortTypeEnum.Serial) || (DefaultConnectionPortType == PortTypeEnum.Ethernet))))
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
        /// Gets whether if device allow offline and some online operations. 
        /// </summary>
        public bool AllowIEC61850OfflineOperations
        {
            get
            {
                // Offline operations apply the same edition rules as online operations without the
                // port checks; templates are always allowed.
                if (((ProtocolType == Iec61850Protocol.IEC61850) && (IEC61850EditionMode < (int)FileTransferMode.CIDEdition2FileTransfer))
                    || ((ProtocolType == IEC103Protocol.IEC103 || ProtocolType == 5) && (IEC61850EditionMode == (int)FileTransferMode.SpecificFileTransfer)))
                {
                    return true;
                }
                else
                {
                    return mIsTemplate;
                }
            }
        }

        /// <summary>
        /// Gets whether if device allow IEC-61850 Ed2 online operations.
        /// </summary>
        public bool AllowIEC61850Ed2OnlineOperations
        {
            get
            {
                // This applies the same port rules as the online check, but requires the CID Ed2
                // edition mode.
                if (((ProtocolType == Iec61850Protocol.IEC61850) && (IEC61850EditionMode == (int)FileTransferMode.CIDEdition2FileTransfer) && (DefaultConnectionPortType != PortTypeEnum.SerialViaModem)) ||
                    ((ProtocolType == IEC103Protocol.IEC103 || ProtocolType == 5) && (IEC61850EditionMode == (int)FileTransferMode.CIDEdition2FileTransfer) && (!AllowFileTransferModeOperations)
                     && ((DefaultConnectionPortType == PortTypeEnum.Serial) || (DefaultConnectionPortType == PortTypeEnum.Ethernet))))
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
        /// Gets whether if device allow IEC-61850 Ed2 offline operations.
        /// </summary>
        public bool AllowIEC61850Ed2OfflineOperations
        {
            get
            {
                // EPro devices and templates always allow Ed2 offline operations, whatever the
                // edition mode.
                if (IsEProDevice || mIsTemplate || (ProtocolType == Iec61850Protocol.IEC61850 && IEC61850EditionMode == (int)FileTransferMode.CIDEdition2FileTransfer) || ((ProtocolType == IEC103Protocol.IEC103 || ProtocolType == 5) && IEC61850EditionMode == (int)FileTransferMode.CIDEdition2FileTransfer))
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
        /// Gets a value indicating whether this instance allow file transfer mode operations.
        /// </summary>
        /// <value>
        ///   <c>true</c> if [allow file transfer mode operations]; otherwise, <c>false</c>.
        /// </value>
        public bool AllowFileTransferModeOperations
        {
            get
            {
                return DefaultConnectionPortType == PortTypeEnum.SerialExtPlatform || DefaultConnectionPortType == PortTypeEnum.SFTPExtPlatform;
            }
        }

        /// <summary>
        /// Gets or sets type of the default connection port.
        /// </summary>
        public PortTypeEnum DefaultConnectionPortType
        {
            get
            {
                return mDefaultConnectionPortType;
            }
            set
            {
                mDefaultConnectionPortType = value;
            }
        }

        /// <summary>
        /// Sets the last connection parameters.
        /// </summary>
        /// <param name="connectedPortType">Type of the connected port.</param>
        /// <param name="settingTimeoutInMinutes">The setting timeout in minutes.</param>
        public void SetLastConnectionParameters(PortTypeEnum connectedPortType, int settingTimeoutInMinutes)
        {
            // Takes the current local time as the connection time; the timeout is applied only for
            // IEC-103 on a front serial port.
            SetLastConnectionParameters(connectedPortType, DateTime.Now, settingTimeoutInMinutes);
        }

        /// <summary>
        /// Sets the last connection parameters.
        /// </summary>
        /// <param name="connectedPortType">Type of the connected port.</param>
        /// <param name="lastConnectionTime">The last connection time.</param>
        public void SetLastConnectionParameters(PortTypeEnum connectedPortType, DateTime lastConnectionTime)
        {
            // This overload leaves the reconnection wait as it is.
            mLastConnectionTime = lastConnectionTime;
            mLastConnectedPortType = connectedPortType;
        }

        /// <summary>
        /// Sets the last connection parameters.
        /// </summary>
        /// <param name="connectedPortType">Type of the connected port.</param>
        /// <param name="lastConnectionTime">The last connection time.</param>
        /// <param name="settingTimeoutInMinutes">The setting timeout in minutes.</param>
        public void SetLastConnectionParameters(PortTypeEnum connectedPortType, DateTime lastConnectionTime, int settingTimeoutInMinutes)
        {
            mLastConnectionTime = lastConnectionTime;
            mLastConnectedPortType = connectedPortType;

            if (ProtocolType == IEC103Protocol.IEC103 && IsFrontSerialPort(mLastConnectedPortType))
            {
                // A timeout of 0 keeps the previous wait, so 0 never cancels the delay.
                if (settingTimeoutInMinutes != 0)
                {
                    // The timeout is given in minutes and stored in seconds; 3 minutes gives 180.
                    RequiredAmountOfTimeToReconnectIec103Devices = 60 * settingTimeoutInMinutes;
                }
            }
        }

        /// <summary>
        /// Gets the reconnection delay.
        /// </summary>
        /// <param name="reconnectionPortType">Type of the reconnection port.</param>
        /// <returns></returns>
        public int GetReconnectionDelay(PortTypeEnum reconnectionPortType)
        {
            // A delay applies only when moving from a front serial session to a port that is not
            // front serial; otherwise it is 0.
            if (NeedToCalculateReconnectionDelay(reconnectionPortType))
            {
                double durationFromLastConnectionTime = (DateTime.Now.Subtract(mLastConnectionTime)).TotalSeconds;
                if (durationFromLastConnectionTime < RequiredAmountOfTimeToReconnectIec103Devices)
                {
                    // Returns the remaining seconds, rounded; with a 120 s wait and 45.6 s elapsed
                    // it returns 120 - 46 = 74.
                    return RequiredAmountOfTimeToReconnectIec103Devices - Convert.ToInt32(durationFromLastConnectionTime);
                }
            }

            return 0;
        }

        /// <summary>
        /// Determines whether [need to calculate reconnection delay] [the specified reconnection port].
        /// </summary>
        /// <param name="reconnectionPortType">Type of the reconnection port.</param>
        /// <returns>
        ///   <c>true</c> if [need to calculate reconnection delay] [the specified reconnection port]; otherwise, <c>false</c>.
        /// </returns>
        private bool NeedToCalculateReconnectionDelay(PortTypeEnum reconnectionPortType)
        {
            return (ProtocolType == IEC103Protocol.IEC103
                    && IsFrontSerialPort(mLastConnectedPortType)
                    && !IsFrontSerialPort(reconnectionPortType));
        }

        /// <summary>
        /// Determines whether [is front serial port] port [the specified port type].
        /// </summary>
        /// <param name="portType">Type of the port.</param>
        /// <returns>
        ///   <c>true</c> if [is front serial port] port [the specified port type]; otherwise, <c>false</c>.
        /// </returns>
        private static bool IsFrontSerialPort(PortTypeEnum portType) => portType == PortTypeEnum.FrontSerial || portType == PortTypeEnum.Serial;

    }
}
