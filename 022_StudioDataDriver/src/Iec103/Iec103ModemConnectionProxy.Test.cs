using System;
using System.Diagnostics;
using Studio.Data.Driver.IEC103DllWrapper;

namespace Studio.Data.Driver.Iec103
{
    /// <summary>
    /// The link test of the modem connection.
    /// </summary>
    public partial class Iec103ModemConnectionProxy
    {
        /// <summary>
        /// Sets the link up, dials when no line is established yet, and asks the bridge whether
        /// the device answers.
        /// </summary>
        public override unsafe bool Test()
        {
            if (0 != Setup())
            {
                return false;
            }

            if (!IsModemConnectionEstablished())
            {
                if (Canceled) return false;

                if (Dial() != 0)
                    return false;
            }

            int returnValue = -1;
            int deviceConnected = 0;
            bool canceled = false;
            try
            {
                returnValue = AIec103FileDll.Iec103CheckConnection(&deviceConnected, &canceled);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Iec103ModemConnectionProxy::Test(): Iec103CheckConnection() failed. Exception occured.");
                Debug.WriteLine(ex.Message);
                return false;
            }

            if (returnValue != 0)
            {
                Debug.WriteLine("Iec103ModemConnectionProxy::Test(): Iec103CheckConnection() failed, error: " + returnValue);
                return false;
            }
            return true;
        }
    }
}
