/*
 * Plain data holder: three public byte fields and one unsigned 16-bit value.
 */
namespace IEC103DotNetDriver.SR
{
    class Datenart2AltType
    {
	        public byte vobX;
	        public byte vobY;
	        public byte undef;
	        public ushort wert;
    }
}
