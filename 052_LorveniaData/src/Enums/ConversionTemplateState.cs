/*
 * States of a conversion template. Undefined is member zero, so it is the value of an unset field.
 */
namespace Lorvenia.Data.Enums
{
	public enum ConversionTemplateState
	{
		Undefined,
		Verified,
		SignError,
		Error
	}
}
