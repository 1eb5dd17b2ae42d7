/*
 * Holds three optional connection keys, one each for the serial, Ethernet and modem slots. They
 * are set only in the constructor and compared by value so the object can serve as a lookup key. A
 * null slot matches only another null slot.
 */
namespace Studio.Data.Facade.Connection.Restricted
{
    /// <summary>
    /// Defines the key of an restricted connection.
    /// </summary>
    internal class RestrictedConnectionKey
    {
        public ConnectionKey ModemConnectionKey { get; private set; }
        public ConnectionKey EthernetConnectionKey { get; private set; }
        public ConnectionKey SerialConnectionKey { get; private set; }

        internal RestrictedConnectionKey(ConnectionKey nSerialConnectonKey, ConnectionKey nEthConnectionKey,
            ConnectionKey nModemConnectionKey)
        {
            this.SerialConnectionKey = nSerialConnectonKey;
            this.EthernetConnectionKey = nEthConnectionKey;
            this.ModemConnectionKey = nModemConnectionKey;
        }

        /// <summary>
        /// Comparison that allows nulls: two nulls are equal, a single null is not, and otherwise
        /// ConnectionKey.Equals decides.
        /// </summary>
        private bool AreEquals(ConnectionKey nKey1, ConnectionKey nKey2)
        {
            if ((nKey1 != null && nKey2 == null) ||
                (nKey1 == null && nKey2 != null))
            {
                return false;
            }

            if (nKey1 == null && nKey2 == null)
            {
                return true;
            }

            return nKey1.Equals(nKey2);
        }

        public override bool Equals(object nObj)
        {
            if (nObj == null || !(nObj is RestrictedConnectionKey))
            {
                return false;
            }

            RestrictedConnectionKey rck = nObj as RestrictedConnectionKey;

            return AreEquals(this.SerialConnectionKey, rck.SerialConnectionKey) &&
                AreEquals(this.EthernetConnectionKey, rck.EthernetConnectionKey) &&
                AreEquals(this.ModemConnectionKey, rck.ModemConnectionKey);
        }

        /// <summary>
        /// XORs the hashes of the non-null slots onto 29. XOR ignores which slot a key is in, so
        /// (A, null, null) and (null, A, null) hash alike while Equals keeps them apart. Equal
        /// objects still hash equally as long as ConnectionKey's hash agrees with its Equals.
        /// </summary>
        public override int GetHashCode()
        {
            int hashCode = 29;
            if (this.SerialConnectionKey != null)
            {
                hashCode ^= this.SerialConnectionKey.GetHashCode();
            }

            if (this.EthernetConnectionKey != null)
            {
                hashCode ^= this.EthernetConnectionKey.GetHashCode();
            }

            if (this.ModemConnectionKey != null)
            {
                hashCode ^= this.ModemConnectionKey.GetHashCode();
            }

            return hashCode;
        }
    }
}
