/*
 * Pairs a group with its description text; types expose lists of these.
 */
namespace TORVATRA.Driver.Interface
{
    public interface IGroupDescription
    {
        string Description { get; set; }
        string Group { get; set; }
    }
}
