/*
 * Presents an IEC103 device element in the property grid and tracks whether it is associated with
 * a physical device. All association state hangs on TypedData.Serial. DeviceSerial and FNumber
 * both read and write it, and IsAssociated and ContainsAssociationInformation test it for null or
 * empty. ClearAssociationData empties it together with the plant reference, description and minor
 * software version. Disassociate simply delegates to ClearAssociationData and discards its result.
 */
using System;
using System.ComponentModel;

using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Library.Device;
using Studio.Data.Driver;
using Studio.Data.Library.Device.Command;
using Studio.Data.Driver.Command.Iec103;
using Studio.Settings.Properties;

namespace Studio.Data.Driver.Iec103
{
    /// <summary>
    /// Proxy class for IEC103 devices
    /// </summary>
    public class Iec103DeviceProxy : AbstractDeviceProxy
    {
        #region Constructors

        public Iec103DeviceProxy(DataDevice element)
            : base(element)
        {
        }
        #endregion

        #region Private Methods

        private void DestructIec103DeviceProxy()
        {
        }

        #endregion

        #region AbstractGenericElementProxy (Abstract) Methods

        override public void Validate()
        {
            throw new Exception("not implemented");
        }

        #endregion

        #region AbstractDeviceProxy (Abstract) properties

        override public string DeviceProtocol
        {
            get
            {
                // The same fixed protocol string is returned for every device this proxy wraps.
                return "IEC870-5-103";
            }
        }
        #endregion

        #region Device association properties

        /// <summary>
        /// Hidden from the property grid; FNumber shows the same serial value read-only.
        /// </summary>
        [Browsable(false)]
        public string DeviceSerial
        {
            get
            {
                return TypedData.Serial;
            }
            set
            {
                TypedData.Serial = value;
            }
        }

        [GlobalizedCategory("DeviceInformation")]
        [GlobalizedDescription("FNumber")]
        [GlobalizedDisplayName("FNumber")]
        [ReadOnly(true)]
        public string FNumber
        {
            get
            {
                return TypedData.Serial;
            }
            set
            {

                TypedData.Serial = value;
            }
        }

        [GlobalizedCategory("DeviceInformation")]
        [GlobalizedDescription("DeviceIec61850Version")]
        [GlobalizedDisplayName("DeviceIec61850Version")]
        [ReadOnly(true)]
        public string DeviceIec61850Version
        {
            // Backed by the minor software version field, which ClearAssociationData also empties.
            get { return TypedData.DeviceMinorSoftwareVersion; }
            set { TypedData.DeviceMinorSoftwareVersion = value; }
        }

        /// <summary>
        /// Hidden so that the grid shows PresentedDeviceModel instead of the raw model.
        /// </summary>
        [Browsable(false)]
        public override string DeviceModel
        {
            get
            {
                return base.DeviceModel;
            }
        }

        [GlobalizedCategory("DeviceInformation")]
        [Browsable(true)]
        [GlobalizedDisplayName("DeviceModel")]
        [GlobalizedDescription("DeviceModel")]
        public override string PresentedDeviceModel
        {
            // The format string comes from application settings, with the device type as {0} and
            // the model as {1}; how they appear depends on that setting.
            get { return string.Format(global::Studio.Settings.Properties.Settings.Default.IEC103PresentedTypeAndModelNameFormat, this.DeviceType, this.DeviceModel); }
        }
        public override bool IsAssociated
        {
            get
            {
                // Association depends only on a non-empty serial, so setting FNumber or
                // DeviceSerial to an empty string makes the device unassociated.
                return !String.IsNullOrEmpty(FNumber);
            }
        }

        public override bool ContainsAssociationInformation
        {
            get
            {
                return !String.IsNullOrEmpty(FNumber);
            }
        }

        public override void Disassociate()
        {
            ClearAssociationData();
        }

        public override bool ClearAssociationData()
        {
            // When the serial is already null or empty this returns false and leaves the plant
            // reference, description and version as they were.
            if (String.IsNullOrEmpty(TypedData.Serial))
            {
                return false;
            }

            TypedData.Serial = String.Empty;
            TypedData.DevicePlantReference = string.Empty;
            TypedData.DeviceDescription = string.Empty;
            TypedData.DeviceMinorSoftwareVersion = string.Empty;
            return true;
        }

        #endregion

        #region Dispose And Finalizer

        /// <summary>
        /// Only the managed path (disposing true) runs the private cleanup; Dispose() passes true
        /// and then suppresses finalization.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                DestructIec103DeviceProxy();
            }
        }

        /// <summary>
        /// Dispose.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion
    }
}
