/*
 * Conversion strictness levels. Strict is member zero, so it is the default for an unset value.
 */
namespace Lorvenia.Data.Enums
{
	public enum ConversionType
	{
		Strict,
		Recommended,
		Unavailable,
	}
}
