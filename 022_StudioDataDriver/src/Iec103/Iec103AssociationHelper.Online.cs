using System;
using System.Diagnostics;
using Studio.Data.Model.Configuration;
using Studio.Data.Driver.IEC103DllWrapper;

namespace Studio.Data.Driver.Iec103
{
    /// <summary>
    /// The identity of the connected device, read from the same online cells as the device
    /// properties of the command control.
    /// </summary>
    public partial class Iec103AssociationHelper
    {
        private const int PTR_TYPE = 1;
        private const int PTR_SW_VERSION = 2;
        private const int PTR_F_NUMBER = 4;
        private const int PTR_IED_SW_VERSION = 5;
        private const int PTR_IED_61850_EDITION = 6;
        private const int PTR_EXTENDED_MODEL = 7;
        private const int PTR_FULL_SOFTWARE_VERSION = 8;

        /// <summary>
        /// The text of an online cell; empty when the device gives none.
        /// </summary>
        private static unsafe string ReadOnlineCell(int address)
        {
            sbyte* pValue = null;
            int iResult = AIec103FileDll.Iec103GetOnlineCellValueOptimal(address, &pValue);
            if (iResult != 0 || pValue == null)
            {
                Debug.WriteLine("Iec103AssociationHelper::ReadOnlineCell(): Iec103GetOnlineCellValueOptimal(" + address + ") failed: " + iResult);
                return string.Empty;
            }
            return new string(pValue).Trim();
        }

        /// <summary>
        /// Reads type, model (the software version cell, as in "139-656"), serial number and
        /// versions of the device; the device counts as identified when type and model are known.
        /// </summary>
        protected override bool InitModelAndSerial()
        {
            try
            {
                this.mOnlineRelayType = ReadOnlineCell(PTR_TYPE);
                this.mOnlineRelayModel = ReadOnlineCell(PTR_SW_VERSION);
                this.mOnlineSerialNumber = ReadOnlineCell(PTR_F_NUMBER);
                if (string.IsNullOrEmpty(this.mOnlineSerialNumber))
                {
                    this.mOnlineSerialNumber = SerialNotAvailable;
                }
                this.mOnlineMinorSoftwareVersion = ReadOnlineCell(PTR_IED_SW_VERSION);
                if (string.IsNullOrEmpty(this.mOnlineMinorSoftwareVersion))
                {
                    this.mOnlineMinorSoftwareVersion = MinorSoftwareVersionNotAvailable;
                }
                this.mOnlineExtendedModel = ReadOnlineCell(PTR_EXTENDED_MODEL);
                this.mOnlineFullSoftwareVersion = ReadOnlineCell(PTR_FULL_SOFTWARE_VERSION);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Iec103AssociationHelper::InitModelAndSerial(): " + ex.Message);
                return false;
            }
            return !string.IsNullOrEmpty(this.mOnlineRelayType) && !string.IsNullOrEmpty(this.mOnlineRelayModel);
        }

        /// <summary>
        /// The project's presented model against the online one ("P139-656"), case ignored.
        /// </summary>
        protected override bool CompareModels(string offlineModel, string offlineModelId)
        {
            return this.ModelModelMatch(offlineModel, offlineModelId);
        }

        /// <summary>
        /// Takes the IEC 61850 edition the device reports over into the project device.
        /// </summary>
        private void SwitchIEC61850EditionMode(DataDevice device)
        {
            int editionMode;
            if (int.TryParse(ReadOnlineCell(PTR_IED_61850_EDITION), out editionMode))
            {
                device.IEC61850EditionMode = editionMode;
            }
        }
    }
}
