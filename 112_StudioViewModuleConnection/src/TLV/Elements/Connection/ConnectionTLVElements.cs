using Studio.Data.Library;

namespace Studio.View.Module.Connection.TLV.Elements.Connection
{
    /// <summary>
    /// The tree elements of the connection node helpers, one per connection proxy kind.
    /// </summary>
    public class SerialConnectionTLVElement : ConnectionTLVElement
    {
        public SerialConnectionTLVElement(SerialConnectionProxy el)
            : base(el)
        {
        }
    }

    public class ModemConnectionTLVElement : ConnectionTLVElement
    {
        public ModemConnectionTLVElement(ModemConnectionProxy el)
            : base(el)
        {
        }
    }

    public class EthernetConnectionTLVElement : ConnectionTLVElement
    {
        public EthernetConnectionTLVElement(EthernetConnectionProxy el)
            : base(el)
        {
        }
    }

    public class ParallelConnectionTLVElement : ConnectionTLVElement
    {
        public ParallelConnectionTLVElement(ParallelConnectionProxy el)
            : base(el)
        {
        }
    }
}
