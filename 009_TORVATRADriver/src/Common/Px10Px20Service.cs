/*
 * Holds the "*" version the Courier comparator stores for unversioned numbers.
 */
namespace TORVATRA.Driver.Common
{
    public static class Px10Px20Service
    {
        public const string OtherVersionId = "*";
    }
}
