/*
 * Categorizes why a client API call failed; the rest client raises ResultCodeNotExpected.
 */
namespace SR.Client.Contracts.Exceptions
{
	public enum ClientApiReason
	{
		ResultCodeNotExpected,
		SanityChecks,
		NotFound
	}
}
