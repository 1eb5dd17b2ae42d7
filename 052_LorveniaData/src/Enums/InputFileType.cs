/*
 * Kinds of input file the program tells apart. Input is member zero, so it is the default.
 */
namespace Lorvenia.Data.Enums
{
	public enum InputFileType
	{
		Input,
		P5Input,
		ConversionTemplate
	}
}
