/*
 * Extends an issue with Fix, which attempts a repair and returns whether it worked.
 */
namespace Melrovex.Diagnostics
{
    public interface IFixableIssue : IIssue
    {
        bool Fix();
    }
}
