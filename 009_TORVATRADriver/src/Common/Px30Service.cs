/*
 * Wildcard "*"; GetSupportedModels includes every version keyed by it for a matching type.
 */
namespace TORVATRA.Driver.Common
{
    public static class Px30Service
    {
        public const string OtherVersionId = "*";
    }
}
