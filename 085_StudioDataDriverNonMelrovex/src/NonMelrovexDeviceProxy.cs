/*
 * Presents a DataDevice to the generic device-proxy layer as a third-party device. The protocol is
 * fixed to "Third Party", the device is never associated, and Validate does nothing. Language, SCL
 * file id and IED name pass straight through to TypedData, and the validation state is shown as a
 * localized Yes or No. Every overridden property is marked Browsable(false) so property grids hide
 * it.
 */
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Model.Configuration;
using System.ComponentModel;


namespace Studio.Data.Driver.NonMelrovex 
{
    public class NonMelrovexDeviceProxy : AbstractDeviceProxy
    {
        public NonMelrovexDeviceProxy(DataDevice element)
            : base(element)
        {
        }
        public override void Validate()
        {
        }
        [Browsable(false)]
        public override string DeviceProtocol
        {
            get { return "Third Party"; }
        }
        [Browsable(false)]
        public override bool IsAssociated
        {
            get { return false; }
        }
        [Browsable(false)]
        public override string PresentedDeviceModel
        {
            get
            {
                // Returns the base DeviceModel unchanged, with no extra formatting.
                return DeviceModel;
            }
        }
        [Browsable(false)]
        public override string DeviceLanguage
        {
            get
            {
                return TypedData.Language;
            }
        }
        [Browsable(false)]
        public override string DeviceValidated
        {
            get
            {
                // Chooses the resource key "Yes" or "No" from IsValidated and returns the
                // localized text that LanguageResources provides for it.
                return LanguageResources.GetString(IsValidated ? "Yes" : "No");
            }
        }
        [Browsable(false)]
        public override string DeviceSclFileId
        {
            get
            {
                return TypedData.SclFileId;
            }
            // The setter writes the value directly into TypedData, with no checks in between.
            set
            {
                TypedData.SclFileId = value;
            }
        }
        [Browsable(false)]
        public override string DeviceSclIedName
        {
            get
            {
                return TypedData.SclIedName;
            }
            set
            {
                TypedData.SclIedName = value;
            }
        }
    }
}
