/// <summary>
/// Pairs a name and a byte type with a static six-byte version block.
/// </summary>
public class GeraeteType
{
	public unsafe static sbyte* DatModVersion = (sbyte*)Module1.AllocateBlock(6ul);

	public string Name;

	public sbyte VdewTyp;
}
