/*
 * Signature verification outcomes. NoSign is member zero, so an unset result reads as NoSign and
 * not as OK.
 */
namespace Lorvenia.Data.Enums
{
	public enum VerificationResult
	{
		NoSign,
		OK,
		Error,
	}
}
