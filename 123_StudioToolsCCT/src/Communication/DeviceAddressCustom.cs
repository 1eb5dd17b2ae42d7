using System;

namespace Studio.Tools.CCT.Communication
{
    /// <summary>
    /// This class is used as an encapsulation of the Device Address.
    /// </summary>
    internal class DeviceAddressCustom
    {
        /// <summary>
        /// This attribute contains the ConnectionParameters of the CommunicationController.
        /// </summary>
        private ConnectionParameters mConnectionParams;

        /// <summary>
        /// This constructor intializes the DeviceAddressCustom.
        /// </summary>
        /// <param name="connParams">The structure with the connection information of the Device Address.</param>
        public DeviceAddressCustom(ConnectionParameters connParams)
        {
            if(connParams == null)
            {
                // The constructor rejects null, so for instances built here the null branches
                // below are never taken.
                throw new NullReferenceException("The Connection Parameters are null.");
            }
            mConnectionParams = connParams;
        }

        /// <summary>
        /// This property gets the IED Address (Device Address).
        /// </summary>
        public Int32 IEDAddress
        {
            get 
            {
                if(mConnectionParams == null)
                {
                    // Zero is used as the illegal address, so callers cannot tell an absent
                    // parameter set from a stored address of zero.
                    return 0; // Return Illegal Address
                }
                else
                {
                    return mConnectionParams.DeviceAddress;
                }
            }
        }

        /// <summary>
        /// This property indicates if the IED Address is valid (it is not null).
        /// </summary>
        public bool AddressValid
        {
            // This reports only whether parameters exist, not whether the address value itself is
            // in range.
            get { return mConnectionParams != null; }
        }
    }
}
