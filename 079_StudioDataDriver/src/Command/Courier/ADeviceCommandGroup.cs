/*
 * Represents one numbered command group on a device. It keeps the group number and a flag that
 * marks the group active when SetActive is called with a matching number. Execute asks the native
 * Courier library to activate this group, then has the parent command control read back which
 * group is active on the connected relay. Execute returns true only when both the native
 * activation returned zero and the parent refresh succeeded.
 */
using System.Diagnostics;
using System.Linq;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Driver.Courier;

namespace Studio.Data.Driver.Command.Courier {
    public class ADeviceCommandGroup : DataDeviceGroup {

        private int m_iGroupID;
        private bool m_bIsActive;

        /// <summary>
        /// If anything after the base constructor throws, bOK stays false and the finally block
        /// disposes the base. The half-built object then does not keep what the base constructor
        /// set up.
        /// </summary>
        public ADeviceCommandGroup(ACourierCommandControl pParent, string strName, int iGroupID, IConnectionProxy pConnection) : base(pParent, strName, pConnection) {
            bool bOK = false;
            try {

                this.m_iGroupID = iGroupID;

                bOK = true;
            }
            finally {
                if(!bOK) {
                    base.Dispose(true);
                }
            }
        }

        public int GroupID {
            get {

                return this.m_iGroupID;
            }
            set {

                this.m_iGroupID = value;
            }
        }

        public override bool IsActive {
            get {

                return m_bIsActive;
            }
        }

        /// <summary>
        /// The flag is overwritten on every call. For example, with GroupID 2, SetActive(2) sets it
        /// true and returns true, while SetActive(3) sets it false and returns false.
        /// </summary>
        public bool SetActive(int value) {

            if(this.GroupID == value) {
                this.m_bIsActive = true;
            }
            else {
                this.m_bIsActive = false;
            }
            
            return (this.m_bIsActive);
        }

        public override unsafe bool Execute(int iCommand) {
            Debug.Assert(null != this.Connection);
            if(null == this.Connection) {
                Debug.WriteLine("Studio::Data::Driver::Command::Courier::ADeviceCommandGroup::Execute(): " +
                        "Connection is null.");
                return false;
            }

            bool bResOfCFWActivateGroup = true;
            // A nonzero return from CFWActivateGroup counts as failure. The failure is only
            // recorded here, and the parent refresh below still runs, so the relay's active group
            // is re-read either way.
            if(0 != ACourierFileDll.CFWActivateGroup(this.GroupID)) {
                Debug.WriteLine("Studio::Data::Driver::Command::Courier::ADeviceCommandGroup::Execute(): " +
                        "CFWActivateGroup() failed.");
                Debug.WriteLine("Studio::Data::Driver::Command::Courier::ADeviceCommandGroup::Execute(): " +
                        new string(ACourierFileDll.CFWGetLastError()));
                bResOfCFWActivateGroup = false;
            }

            Debug.WriteLine("Studio::Data::Driver::Command::Courier::ADeviceCommandGroup::Execute(): " +
                "read active group from connected relay.");
            // If the parent is not an ACourierCommandControl, or the refresh fails, the result is
            // false even when the activation above succeeded.
            ACourierCommandControl pCmd = this.Parent as ACourierCommandControl;
            if(null != pCmd && pCmd.SetGroupActiveStatus())
            {
                return bResOfCFWActivateGroup;
            }
            Debug.WriteLine("Studio::Data::Driver::Command::Courier::ADeviceCommandGroup::Execute(): " +
                "pCmd is null or SetGroupActiveStatus() failed.");
            return false;
        }

        /// <summary>
        /// The group holds no resources of its own, so both the disposing and the finalizer paths
        /// hand straight to the base implementation.
        /// </summary>
        protected override void Dispose(bool bIsDisposing) {
            if(bIsDisposing) {
                try {
                }
                finally {
                    base.Dispose(bIsDisposing);
                }
            }
            else {
                base.Dispose(bIsDisposing);
            }
        }
    }
}
