/*
 * Builds a flags value that describes how the project device matches the device seen online, and
 * copies the online identity back into the project. CheckAssociationStatus starts from the parent
 * connection's TestConnectionResult and finds the owning DataDevice. It calls InitModelAndSerial,
 * then ORs in one flag for each model, software-version and serial check. IsFlagSet reads some of
 * those flags back to choose a commission flag. The online values are fields from the base helper.
 * Associate copies them only once the online model and serial are non-empty, so it depends on
 * whatever filled them beforehand.
 */
using System;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Library;

namespace Studio.Data.Driver.Iec103
{
    public partial class Iec103AssociationHelper : AbstractAssociationHelper
    {
        #region Member Variables

        /// <summary>
        /// Accumulated result flags. They are reset to CommUnknown at construction and overwritten
        /// from the parent's result at the start of every CheckAssociationStatus, so flags never
        /// carry over from one check to the next.
        /// </summary>
        private TestConnectionResultEnum mTestConnectionResult;

        #endregion Member Variables
        #region Helper Methods

        /// <summary>
        /// True only when every bit of flag is set. For a combined flag, a partial match returns
        /// false.
        /// </summary>
        bool IsFlagSet(TestConnectionResultEnum flag)
        {
            return (this.mTestConnectionResult & flag) == flag;
        }

        #endregion Helper Methods

        #region Protected Methods

        private static string MinorSoftwareVersionNotAvailable = "Not measured";
        /// <summary>
        /// Marker text compared by IgnoreSerial. An online serial equal to it means the serial is
        /// to be ignored.
        /// </summary>
        protected static string SerialNotAvailable = "Not available";

        #endregion Protected Methods
        #region Constructor

        /// <summary>
        /// The parent is the connection proxy. Its TestConnectionResult seeds every check, and its
        /// Data element is used to locate the project DataDevice.
        /// </summary>
        public Iec103AssociationHelper(IConnectionProxy parent) : base(parent)
        {
            mTestConnectionResult = TestConnectionResultEnum.CommUnknown;
        }

        #endregion Constructor

        /// <summary>
        /// With no DataDevice ancestor, only the parent's flags are returned. If InitModelAndSerial
        /// fails, the result also carries CommSerialOk. Otherwise CommOk is added, followed by
        /// independent flags for the model, version and serial checks and exactly one commission
        /// flag.
        /// </summary>
        public override TestConnectionResultEnum CheckAssociationStatus()
        {
            this.mTestConnectionResult = this.mParent.TestConnectionResult;
            var dataSwitchGear = ((IElementProxy)this.mParent).Data.GetFirstParentByType<DataDevice>();
            // The cast to object makes this a reference comparison with null, which bypasses any
            // equality operator overloaded on DataDevice.
            if (null == (object)dataSwitchGear)
            {
                return this.mTestConnectionResult;
            }

            // Comm OK
            this.mTestConnectionResult |= TestConnectionResultEnum.CommSerialOk;

            // check if project data has the same model as online one. if not return
            SwitchIEC61850EditionMode(dataSwitchGear);
            if (!InitModelAndSerial())
            {
                return this.mTestConnectionResult;
            }

            // Switch Gear OK
            this.mTestConnectionResult |= TestConnectionResultEnum.CommOk;

            //check if model number is correct
            if (this.CompareModels(dataSwitchGear.PresentedModel, this.PresentedModel()))
            {
                // A true CompareModels result sets both EmptySerialInProject and AssociationWarn.
                // These two bits are read back below as emptySerialNumber and modelNumberOk.
                this.mTestConnectionResult |= TestConnectionResultEnum.EmptySerialInProject | TestConnectionResultEnum.AssociationWarn;
                
            }

            // check if device software version match
            if (string.IsNullOrEmpty(dataSwitchGear.DeviceMinorSoftwareVersion) ||
                dataSwitchGear.DeviceMinorSoftwareVersion.Equals(this.mOnlineMinorSoftwareVersion))
            {
                // An empty project version counts as a match, so a device with no stored version
                // still gets the version-ok flag.
                this.mTestConnectionResult |= TestConnectionResultEnum.AssociationPhysicalDeviceVersionOk;
              
            }

            // check if serial number match
            if (dataSwitchGear.Serial.Equals(this.mOnlineSerialNumber))
            {
                this.mTestConnectionResult |= TestConnectionResultEnum.AssociationOk;
            }

            // These bits may come from the checks above or from the parent's result that seeded
            // the flags at the start.
            var emptySerialNumber = this.IsFlagSet(TestConnectionResultEnum.EmptySerialInProject);
            var modelNumberOk = this.IsFlagSet(TestConnectionResultEnum.AssociationWarn);
            var serialNumberOk = this.IsFlagSet(TestConnectionResultEnum.AssociationOk);

            bool violating;
            // Example: an empty project serial with the model flags set gives violating = true and
            // AfterCommission. A non-empty project serial also needs the serial-match flag before
            // violating becomes true.
            if (string.IsNullOrEmpty(dataSwitchGear.Serial))
            {
                if (emptySerialNumber && modelNumberOk)
                {
                    violating = true;
                }
                else
                {
                    violating = false;
                }
            }
            else
            {
                if (emptySerialNumber && modelNumberOk && serialNumberOk)
                {
                    violating = true;
                }
                else
                {
                    violating = false;
                }
            }
        
            // Exactly one of the two commission flags is added on every path that reaches this
            // point.
            if (violating)
            {
                this.mTestConnectionResult |= TestConnectionResultEnum.EmptySerialOnlineAfterCommission;
            }
            else
            {
                this.mTestConnectionResult |= TestConnectionResultEnum.EmptySerialOnlineBeforeCommission;
            }

            // check if serial is empty. if not notify the caller
            if (!string.IsNullOrEmpty(dataSwitchGear.Serial))
            {
                this.mTestConnectionResult |= TestConnectionResultEnum.SwitchGearSerialIsNotEmpty;
            }          

            return this.mTestConnectionResult;
        }

        /// <summary>
        /// Assumes a DataDevice ancestor exists. The minor version is filled only when
        /// file-transfer operations are not allowed and the project value is empty or whitespace.
        /// The extended model and full version are always overwritten.
        /// </summary>
        public override void PostCheckAssociationStatusWork()
        {
            //update extra information
            var dataSwitchGear = ((IElementProxy)mParent).Data.GetFirstParentByType<DataDevice>();

            if (!dataSwitchGear.AllowFileTransferModeOperations)
            {
                if (string.IsNullOrEmpty(dataSwitchGear.DeviceMinorSoftwareVersion)
                    || string.IsNullOrEmpty(dataSwitchGear.DeviceMinorSoftwareVersion.Trim()))
                {
                    dataSwitchGear.DeviceMinorSoftwareVersion = this.mOnlineMinorSoftwareVersion;
                }
            }
            
            dataSwitchGear.ExtendedModel = this.mOnlineExtendedModel;
            dataSwitchGear.FullSoftwareVersion = this.mOnlineFullSoftwareVersion;
        }

        /// <summary>
        /// Succeeds only when both the online model and the online serial are non-empty and a
        /// DataDevice exists. On success it clears the online model, serial and minor version, so a
        /// repeated call returns false until they are set again.
        /// </summary>
        public override bool Associate()
        {
            //IEC103 can not rename device
            if (!string.IsNullOrEmpty(this.mOnlineRelayModel) && !string.IsNullOrEmpty(this.mOnlineSerialNumber))
            {
                var dataDevice = ((IElementProxy)mParent).Data.GetFirstParentByType<DataDevice>();
                if (null == (object)dataDevice)
                {
                    return false;
                }

                dataDevice.Model = this.mOnlineRelayModel;
                dataDevice.Serial = this.mOnlineSerialNumber;

                this.mOnlineRelayModel = string.Empty;
                this.mOnlineSerialNumber = string.Empty;
                this.mOnlineMinorSoftwareVersion = string.Empty;

                return true;
            }

            return false;
        }

        public override bool IgnoreSerial()
        {
            return this.mOnlineSerialNumber.Equals(Iec103AssociationHelper.SerialNotAvailable);
        }

        public override string Serial()
        {
            return this.mOnlineSerialNumber;
        }

        public override string SerialFieldName()
        {
            return "FNumber";
        }

        public override string PresentedModel()
        {
            // Example: relay type "14" and relay model "A" give "P14-A". CheckAssociationStatus
            // compares this string with the project's PresentedModel.
            return string.Format("{0}{1}-{2}", "P", this.mOnlineRelayType, this.mOnlineRelayModel);
        }
    }
}
