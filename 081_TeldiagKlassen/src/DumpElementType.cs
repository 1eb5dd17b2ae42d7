public class DumpElementType
{
	public int Valid;

	public byte[] Daten;

	public int Anzahl;

	public uint Offset;

	public uint Selector;

	/// <summary>
	/// This copy constructor copies nothing and leaves Daten null.
	/// </summary>
	public DumpElementType(DumpElementType source)
	{
	}

	public DumpElementType()
		: base()
	{
		// Each element owns a 256-byte data buffer, with Anzahl starting at 0.
		byte[] daten = new byte[256];
		Daten = daten;
		daten[0] = 0;
		Anzahl = 0;
		Offset = 0u;
		Selector = 0u;
	}
}
