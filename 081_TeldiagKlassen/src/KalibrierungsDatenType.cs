/// <summary>
/// Two static 640-byte blocks, AdrInhalt and Valid, allocated through Module1 when the type
/// initializes.
/// </summary>
internal class KalibrierungsDatenType
{
	unsafe public static int* AdrInhalt = (int*)Module1.AllocateBlock(640ul);

	unsafe public static int* Valid = (int*)Module1.AllocateBlock(640ul);
}
