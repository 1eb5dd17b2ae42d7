using System.Net;

namespace DataModel.iec61850
{
    /// <summary>
    /// The IED constructor creates its own AccessPoint and points IED back at itself. Defaults are
    /// AP_ID "1.1.1.999.1", AE_Qualifier "12", PSelector and SSelector 1, and TSelector 0, all
    /// stored as plain integers.
    /// </summary>
    public class AccessPoint
    {
        #region Properties

        /// <summary>
        /// IED, to which the Access Point belongs
        /// </summary>
        public IED IED { get; set; }

        /// <summary>
        /// Name of Access Point
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// IP address of Access Point
        /// </summary>
        public IPAddress IP { get; set; }

        /// <summary>
        /// Netmask of Access Point
        /// </summary>
        public IPAddress Netmask { get; set; }

        /// <summary>
        /// Gateway of Access Point
        /// </summary>
        public IPAddress Gateway { get; set; }

        /// <summary>
        /// Unique ID of Access Point 
        /// needs to be the same as in the SCD project
        /// </summary>
        public string AP_ID { get; set; } = "1.1.1.999.1";

        /// <summary>
        /// AE = Application Entity
        /// </summary>
        public string AE_Qualifier { get; set; } = "12";

        /// <summary>
        /// Presentation service selector of the AP
        /// address of layer 6, encoded in hex
        /// </summary>
        public int PSelector { get; set; } = 1;

        /// <summary>
        /// Session service selector of the AP
        /// address of layer 5, encoded in hex
        /// </summary>
        public int SSelector { get; set; } = 1;

        /// <summary>
        /// TCP service selector of the AP
        /// address of layer 4, encoded in hex
        /// </summary>
        public int TSelector { get; set; }
        #endregion
    }
}
