/*
 * Event data that carries a single flag telling handlers whether an update was still valid; the
 * constructor sets it once through a private setter.
 */
using System;

namespace JaldeMex.SoftwareUpdate
{
    public class EndUpdateValidityCheckEventArgs : EventArgs
    {
        private bool isUpdateStillValid;

        public EndUpdateValidityCheckEventArgs(bool isUpdateStillValid)
        {
            SetIsUpdateStillValid(isUpdateStillValid);
        }
        public bool IsUpdateStillValid
        {
            get
            {
                return isUpdateStillValid;
            }
        }

        private void SetIsUpdateStillValid(bool value)
        {
            isUpdateStillValid = value;
        }
    }
}
