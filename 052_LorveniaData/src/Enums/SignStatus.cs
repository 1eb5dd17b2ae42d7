/*
 * Signature status values. Unknown is member zero, so it is the default for an unset field.
 */
namespace Lorvenia.Data.Enums
{
	public enum SignStatus
	{
		Unknown,
		Signed,
		NotSigned,
		Wrong
	}
}
