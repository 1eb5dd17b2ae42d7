/*
 * Callback kinds: password and username-and-password queries and acceptances, plus events.
 */
namespace Studio.Data.Driver.Courier
{
    public enum ACourierCallbackType
    {
        PasswordQuery,
        PasswordAcceptance,
        Event,
        UsernameAndPasswordQuery,
        UsernameAndPasswordAcceptance,
        UsernameAndPasswordCSEd3Query
    }
}
