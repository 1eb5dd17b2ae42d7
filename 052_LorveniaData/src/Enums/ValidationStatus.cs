/*
 * Validation status values. Default is member zero, so an unset status reads as Default.
 */
namespace Lorvenia.Data.Enums
{
	public enum ValidationStatus
	{
		Default,
		Error,
		Success,
		Working
	}
}
