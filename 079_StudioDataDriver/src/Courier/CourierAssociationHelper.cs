namespace Studio.Data.Driver.Courier {

    using System.Diagnostics;

    using Studio.Data.Library;
    using Studio.Data.Library.Device.Connection;

    /// <summary>
    /// Association helper for Courier protocol.
    /// </summary>
    internal class CourierAssociationHelper : AbstractAssociationHelper {

        #region Private members

        private string mOnlineRelayDescription;

        private string mOnlineRelayPlantReference;

        /// <summary>
        /// Starts as NoRelayFound and is used as a set of flags, which IsFlagSet tests bit by bit.
        /// </summary>
        private TestConnectionResultEnum mTestConnectionResult;

        /// <summary>
        /// Checks if the flag is set.
        /// </summary>
        /// <param name="flag">The flag.</param>
        /// <returns><c>true</c> if the flag is set; otherwise, <c>false</c>.</returns>
        private bool IsFlagSet(TestConnectionResultEnum flag) {
            // True only when every bit of the flag is set in the stored result.
            return (this.mTestConnectionResult & flag) == flag;
        }

        /// <summary>
        /// Initialize the model and the serial members.
        /// </summary>
        /// <returns><c>true</c> if succeeds, <c>false</c> otherwise.</returns>
        protected override unsafe bool InitModelAndSerial() {
            int iRetVal = -1;
            // When the connection is already flagged as established, the online info is not read
            // again and the values already held by the native library are used.
            if (!this.IsFlagSet(TestConnectionResultEnum.TestConnectionResultConnectionEstablished)) {
                try {
                    iRetVal = ACourierFileDll.CFWReadOnlineInfo();
                } catch (System.Exception exp) {
                    Debug.WriteLine("ACourierSerialConnection::TestConnection(): CFWReadOnlineInfo() failed. Exception occured.");
                    Debug.WriteLine(exp.Message);
                    return false;
                }
                if (0 != iRetVal) {
                    Debug.WriteLine("ACourierSerialConnection::TestConnection(): ACourierFileDll::CFWReadOnlineInfo() failed.");
                    Debug.WriteLine(new string(ACourierFileDll.CFWGetLastError()));
                    return false;
                }
            }

            //Retrieve the Serial number.
            this.mOnlineSerialNumber = new string(ACourierFileDll.CFWGetOnlineRelaySerialNumber());
            // Every getter returns characters that are copied into a managed string before being
            // stored.
            this.mOnlineRelayModel = new string(ACourierFileDll.CFWGetOnlineRelayModelName());
            this.mOnlineRelayDescription = new string(ACourierFileDll.CFWGetOnlineRelayDescription());
            this.mOnlineRelayPlantReference = new string(ACourierFileDll.CFWGetOnlineRelayPlant());
            this.mOnlineMinorSoftwareVersion = new string(ACourierFileDll.CFWGetOnlineRelayFirmware());

            // for some models, the online relay model contains trailing spaces
            this.mOnlineRelayModel = this.mOnlineRelayModel.Trim();

            // Success needs both a serial number and a model; description, plant reference and
            // firmware may be empty.
            if (!string.IsNullOrEmpty(this.mOnlineSerialNumber) && !string.IsNullOrEmpty(this.mOnlineRelayModel)) {
                // Success!!
                return true;
            }

            // return failure
            return false;
        }

        /// <summary>
        /// Compares the offline and online models.
        /// </summary>
        /// <param name="offlineModel">The offline model.</param>
        /// <param name="onlineModel">The online model.</param>
        /// <returns><c>true</c> if succeeds, <c>false</c> otherwise.</returns>
        protected override bool CompareModels(string offlineModel, string onlineModel) {

            // rely on the base class Madel Model Cmpare
            bool retVal = true;

            // Each model name is cut back to the text before its last space before comparing, so
            // only that leading part has to match.
            int offlineLastSpaceIdx;
            int onlineLastSpaceIdx;

            // Example: "P141 X" becomes "P141". A name with no space is compared whole.
            offlineLastSpaceIdx = offlineModel.LastIndexOf(" ");
            onlineLastSpaceIdx = onlineModel.LastIndexOf(" ");
            if (-1 != offlineLastSpaceIdx) {
                offlineModel = offlineModel.Substring(0, offlineLastSpaceIdx);
            }
            if (-1 != onlineLastSpaceIdx) {
                onlineModel = onlineModel.Substring(0, onlineLastSpaceIdx);
            }


            // The comparison itself is left to the base class once the names are cut.
            if (!base.ModelModelMatch(offlineModel, onlineModel)) {
                retVal = false;
            }

            return retVal;
        }
        #endregion

        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="T:CourierAssociationHelper"/> class.
        /// </summary>
        /// <param name="parent">The parent connection.</param>
        public CourierAssociationHelper(IConnectionProxy parent)
            : base(parent) {

            this.mOnlineRelayDescription = string.Empty;
            this.mOnlineRelayPlantReference = string.Empty;

            this.mTestConnectionResult = TestConnectionResultEnum.TestConnectionResultNoRelayFound;
        }
        #endregion

        /// <summary>
        /// Associates this instance.
        /// </summary>
        /// <returns><c>true</c> if succeeds, <c>false</c> otherwise.</returns>
        public override bool Associate() {

            if (!string.IsNullOrEmpty(this.mOnlineRelayModel) && !string.IsNullOrEmpty(this.mOnlineSerialNumber)) {

                // The device record is found by walking up from the parent connection; if none
                // exists, nothing is written and the call fails.
                Model.Configuration.DataDevice dataDevice = ((IElementProxy)this.mParent).Data.GetFirstParentByType<Model.Configuration.DataDevice>();
                if (dataDevice == null) {
                    return false;
                }

                dataDevice.Model = this.mOnlineRelayModel;
                dataDevice.ModelId = this.mOnlineRelayModel;
                dataDevice.Serial = this.mOnlineSerialNumber;
                dataDevice.DeviceDescription = this.mOnlineRelayDescription;
                dataDevice.DevicePlantReference = this.mOnlineRelayPlantReference;
                dataDevice.DeviceMinorSoftwareVersion = this.mOnlineMinorSoftwareVersion;

                // update ModelIssue member from the last charachter of the Minor Software Version
                int lenVersion = this.mOnlineMinorSoftwareVersion.Length;
                if (lenVersion > 0) {
                    // ModelIssue is the last character of the firmware text; for example "57A"
                    // gives "A". It is left unchanged when the firmware text is empty.
                    dataDevice.ModelIssue = this.mOnlineMinorSoftwareVersion.Substring(lenVersion - 1, 1);
                }

                // success, clean the online members
                this.mOnlineRelayModel = string.Empty;
                // The online values are cleared, so a second Associate without a new read returns
                // false.
                this.mOnlineSerialNumber = string.Empty;
                this.mOnlineRelayDescription = string.Empty;
                this.mOnlineRelayPlantReference = string.Empty;
                this.mOnlineMinorSoftwareVersion = string.Empty;

                return true;
            }
            return false;
        }

        /// <summary>
        /// Gets the Serial number.
        /// </summary>
        /// <returns>Serial number if succeeds, <code>null</code> otherwise.</returns>
        public override string Serial() {
            return this.mOnlineSerialNumber;
        }
    }
}
