/*
 * Exposes a Courier device's identity data for property display and tracks whether the device is
 * associated. Each identity property reads and writes a field of TypedData. A device counts as
 * associated whenever its serial is non-empty. ClearAssociationData blanks the serial along with
 * the description, plant reference, software version and SCL fields, and Disassociate calls it and
 * ignores its result. Dispose(bool) does nothing, so Dispose() only suppresses finalization, and
 * Validate always throws.
 */
using System;
using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Driver.Courier {
    public class CourierDeviceProxy : AbstractDeviceProxy, IDisposable {

        public CourierDeviceProxy(DataDevice element)
            : base(element) {

        }

        #region IBasicDriverInterface Members

        /// <summary>
        /// Declared with new rather than override, so it hides the base Dispose(bool). Calls made
        /// through a base-typed reference do not reach this empty body.
        /// </summary>
        protected new virtual void Dispose(bool bIsDisposing) {
        }

        public override void Validate() {
            throw new Exception("not implemented");
        }

        public void Dispose() {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion

        #region Custom Properties

        public override string DeviceProtocol {
            get { return "Courier"; }
        }

        /// <summary>
        /// The string keys select localized category, description and display-name text.
        /// ReadOnly(true) only makes a property grid show the value as read-only; code can still
        /// call the setter.
        /// </summary>
        [GlobalizedCategoryAttribute("DeviceInformation")]
        [GlobalizedDescriptionAttribute("SerialNumber")]
        [GlobalizedDisplayNameAttribute("SerialNumber")]
        [ReadOnly(true)]
        public string DeviceSerial {
            get {
                return TypedData.Serial;
            }

            set {
                TypedData.Serial = value;
            }
        }

        [GlobalizedCategoryAttribute("DeviceInformation")]
        [GlobalizedDescriptionAttribute("SoftwareReference")]
        [GlobalizedDisplayNameAttribute("SoftwareReference")]
        [ReadOnly(true)]
        public string DeviceSoftwareReference {
            // This property is backed by DeviceMinorSoftwareVersion, not by a field with a
            // matching name.
            get {
                return TypedData.DeviceMinorSoftwareVersion;
            }
            set {
                TypedData.DeviceMinorSoftwareVersion = value;
            }
        }

        [GlobalizedCategoryAttribute("DeviceInformation")]
        [GlobalizedDescriptionAttribute("DeviceDescription")]
        [GlobalizedDisplayNameAttribute("DeviceDescription")]
        [ReadOnly(true)]
        public string DeviceDescription {
            get {
                return TypedData.DeviceDescription;
            }
            set {
                TypedData.DeviceDescription = value;
            }
        }

        [GlobalizedCategoryAttribute("DeviceInformation")]
        [GlobalizedDescriptionAttribute("DevicePlantReference")]
        [GlobalizedDisplayNameAttribute("DevicePlantReference")]
        [ReadOnly(true)]
        public string DevicePlantReference {
            get {
                return TypedData.DevicePlantReference;
            }
            set {
                TypedData.DevicePlantReference = value;
            }
        }
        #endregion

        #region IDeviceInfo Members

        /// <summary>
        /// IsAssociated and ContainsAssociationInformation use the same test, so they always agree.
        /// </summary>
        public override bool IsAssociated {
            get {
                return !string.IsNullOrEmpty(this.DeviceSerial);
            }
        }

        public override bool ContainsAssociationInformation {
            get {
                return !string.IsNullOrEmpty(this.DeviceSerial);
            }
        }

        public override void Disassociate() {
            this.ClearAssociationData();
        }

        /// <summary>
        /// Returns false without touching anything when the serial is already null or empty. In
        /// that case the other five fields keep whatever they hold. Otherwise it empties all six
        /// fields and returns true.
        /// </summary>
        public override bool ClearAssociationData() {
            if(string.IsNullOrEmpty(TypedData.Serial))
            {
                return false;
            }
            TypedData.Serial = string.Empty;
            TypedData.DevicePlantReference = string.Empty;
            TypedData.DeviceDescription = string.Empty;
            TypedData.DeviceMinorSoftwareVersion = string.Empty;
            TypedData.SclFileId = string.Empty;
            TypedData.SclIedName = string.Empty;

            return true;
        }
        #endregion
    }
}
