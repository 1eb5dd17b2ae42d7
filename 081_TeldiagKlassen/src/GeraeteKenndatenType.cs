/// <summary>
/// Exposes one static 120-byte block, allocated through Module1 when the type initializes.
/// </summary>
public class GeraeteKenndatenType
{
	unsafe public static int* AdrInhalt = (int*)Module1.AllocateBlock(120ul);
}
