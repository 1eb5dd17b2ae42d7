/// <summary>
/// Nine static unmanaged text blocks, allocated through Module1 when the type initializes. Seven of
/// them are 256 bytes, while SachNummer and KNummer are 5 bytes each. Because the blocks are
/// static, every instance shares them.
/// </summary>
public class ZusatzSachKNummernType
{
	public static unsafe sbyte* KeKNummer = (sbyte*)Module1.AllocateBlock(256ul);
	public static unsafe sbyte* KeSachNummer = (sbyte*)Module1.AllocateBlock(256ul);
	public static unsafe sbyte* KeSachnrLwlGlas = (sbyte*)Module1.AllocateBlock(256ul);
	public static unsafe sbyte* KeSachnrLwlKunst = (sbyte*)Module1.AllocateBlock(256ul);
	public static unsafe sbyte* KeSachnrRs485 = (sbyte*)Module1.AllocateBlock(256ul);
	public static unsafe sbyte* MmiKNummer = (sbyte*)Module1.AllocateBlock(256ul);
	public static unsafe sbyte* MmiSachNummer = (sbyte*)Module1.AllocateBlock(256ul);
	public static unsafe sbyte* SachNummer = (sbyte*)Module1.AllocateBlock(5ul);
	public static unsafe sbyte* KNummer = (sbyte*)Module1.AllocateBlock(5ul);
}
